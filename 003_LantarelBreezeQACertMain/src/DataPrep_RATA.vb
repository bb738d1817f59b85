Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan


Namespace Lantarel.Breeze.QACertMain
''' <summary>
''' The module keeps no state of its own. The Recalculate routines overwrite derived fields in place
''' and clear them to Nothing when inputs are missing.
''' </summary>
Public Module DataPrep_RATA

#Region " Public ENUMs "

    'The main workhorse system types from CEDR SystemTypeCode_T
    Public Enum SystemTypeCodeEnum As Integer
        ''' <summary>
        ''' The combined members CO2_O2 and H2O_H2OM let one reference method list serve two system
        ''' types. This enum is separate from SystemTypeCodeType, which the recalculation routines
        ''' use.
        ''' </summary>
        CO2_O2
        H2O_H2OM
        NOx
        NOxC
        SO2
        Flow
    End Enum

#End Region 'Public ENUMs

#Region " Private Classes "

    ''' <summary>
    ''' Sort order: a dated run sorts by its date plus its hour and minute. A run with an hour or
    ''' minute but no date sorts on 1/1/0001 at that time, ahead of every dated run. Runs with no
    ''' date and no time come last, ordered by RunNumber. A Nothing entry sorts first.
    ''' </summary>
    Private Class RATARunDataTimeComparer
        Implements IComparer(Of RATARunData)

        'Compares RATA run data by actual starting date time
        Public Function Compare(ByVal x As RATARunData, ByVal y As RATARunData) As Integer Implements System.Collections.Generic.IComparer(Of RATARunData).Compare
            'Allows for runs without a begin time still be sequestered this way
            'Begin by trying to construct a fully precise DateTime for these Runs
            If Not x Is Nothing AndAlso Not y Is Nothing Then
                Dim x_fullDT As Nullable(Of Date) = x.BeginDate
                Dim y_fullDT As Nullable(Of Date) = y.BeginDate

                Dim x_Hour As Integer = -1
                Dim x_Minute As Integer = -1
                Dim y_Hour As Integer = -1
                Dim y_Minute As Integer = -1
                ' TryParse fails on empty or non-numeric text, which is then treated as no hour or
                ' minute. Parsed values are not range checked: an hour above 23 throws in the New
                ' DateTime branch but rolls into the next day in the Add branches.
                Dim xHasH As Boolean = Integer.TryParse(x.BeginHour, x_Hour)
                Dim xHasM As Boolean = Integer.TryParse(x.BeginMinute, x_Minute)
                Dim yHasH As Boolean = Integer.TryParse(y.BeginHour, y_Hour)
                Dim yHasM As Boolean = Integer.TryParse(y.BeginMinute, y_Minute)

                'Apply any Hours and Minutes to the date if any exist
                If xHasH And xHasM Then
                    'Apply both Hours and Minutes
                    If x_fullDT.HasValue Then
                        ' Example: BeginHour "14" and BeginMinute "30" add 870 minutes to the
                        ' date.
                        x_fullDT = x_fullDT.Value.AddMinutes((60 * x_Hour) + x_Minute)
                    Else
                        'Default to 1/1/0001 when no date is supplied in the data
                        'Not starting from 1/1/0000 since that is not a valid DateTime
                        x_fullDT = New DateTime(1, 1, 1, x_Hour, x_Minute, 0)
                    End If
                ElseIf xHasH Then
                    'Apply only Hours
                    If x_fullDT.HasValue Then
                        x_fullDT = x_fullDT.Value.AddHours(x_Hour)
                    Else
                        'Default to 1/1/0001 when no date is supplied in the data
                        'Not starting from 1/1/0000 since that is not a valid DateTime
                        x_fullDT = New DateTime(1, 1, 1, x_Hour, 0, 0)
                    End If
                ElseIf xHasM Then
                    'Apply only Minutes
                    If x_fullDT.HasValue Then
                        x_fullDT = x_fullDT.Value.AddMinutes(x_Minute)
                    Else
                        'Default to 1/1/0001 when no date is supplied in the data
                        'Not starting from 1/1/0000 since that is not a valid DateTime
                        x_fullDT = New DateTime(1, 1, 1, 0, x_Minute, 0)
                    End If
                Else
                    'Apply neither.  Put at end of its sort group
                    If x_fullDT.HasValue Then
                        ' A dated run without a time lands at 23:59, after the timed runs of its
                        ' day. It ties with another untimed run of that day or a run timed 23:59.
                        x_fullDT = x_fullDT.Value.AddMinutes(1439) 'Last possible Hour and Minute
                    End If
                End If
                If yHasH And yHasM Then
                    'Apply both Hours and Minutes
                    If y_fullDT.HasValue Then
                        y_fullDT = y_fullDT.Value.AddMinutes((60 * y_Hour) + y_Minute)
                    Else
                        'Default to 1/1/0001 when no date is supplied in the data
                        'Not starting from 1/1/0000 since that is not a valid DateTime
                        y_fullDT = New DateTime(1, 1, 1, y_Hour, y_Minute, 0)
                    End If
                ElseIf yHasH Then
                    'Apply only Hours
                    If y_fullDT.HasValue Then
                        y_fullDT = y_fullDT.Value.AddHours(y_Hour)
                    Else
                        'Default to 1/1/0001 when no date is supplied in the data
                        'Not starting from 1/1/0000 since that is not a valid DateTime
                        y_fullDT = New DateTime(1, 1, 1, y_Hour, 0, 0)
                    End If
                ElseIf yHasM Then
                    'Apply only Minutes
                    If y_fullDT.HasValue Then
                        y_fullDT = y_fullDT.Value.AddMinutes(y_Minute)
                    Else
                        'Default to 1/1/0001 when no date is supplied in the data
                        'Not starting from 1/1/0000 since that is not a valid DateTime
                        y_fullDT = New DateTime(1, 1, 1, 0, y_Minute, 0)
                    End If
                Else
                    'Apply neither.  Put at end of its sort group
                    If y_fullDT.HasValue Then
                        y_fullDT = y_fullDT.Value.AddMinutes(1439) 'Last possible Hour and Minute
                    End If
                End If
                If x_fullDT.HasValue AndAlso y_fullDT.HasValue Then
                    'Both have a value.  Note: they could still be equal.
                    '-> Both without Hours or Minutes could be moved to the end of the next lowest group (BeginDate or very end) and
                    'be found equal (except for their BeginDate precision.  But this is ok since the order for them does not matter 
                    'with regards to calculating results.
                    Return Date.Compare(x_fullDT.GetValueOrDefault, y_fullDT.GetValueOrDefault)
                ElseIf y_fullDT.HasValue Then
                    'y has a value and x does not
                    Return -1
                ElseIf x_fullDT.HasValue Then
                    'x has a value and y does not
                    Return 1
                Else
                    'Neither has any time data.  Sort only by RunNumber
                    Return Decimal.Compare(x.RunNumber, y.RunNumber)
                End If
            Else
                ' A Nothing entry sorts ahead of any run, and two Nothing entries compare equal.
                If Not y Is Nothing Then Return -1
                If Not x Is Nothing Then Return 1
                Return 0
            End If
        End Function

    End Class
#End Region 'Private Classes

#Region " Public Classes "

    ''' <summary>
    ''' Immutable result of RATARunDataListSummarized. The fields are set only by the Friend
    ''' constructor, and the private constructor blocks creating an empty summary.
    ''' </summary>
    Public Class RATARunDataStatSummary

        Private Sub New()
            'Can not make a RATARunDataStatSummary without specifying which RATARunData to use
        End Sub

        ''' <summary>
        ''' With fewer than two runs, std, cc and t are passed as Nothing.
        ''' </summary>
        Friend Sub New(ByVal n As Integer, ByVal load As Nullable(Of Decimal), ByVal cems As Nullable(Of Decimal), ByVal rata As Nullable(Of Decimal), ByVal diff As Nullable(Of Decimal), ByVal std As Nullable(Of Decimal), ByVal cc As Nullable(Of Decimal), ByVal t As Nullable(Of Decimal))
            Me.UsedRunCount = n
            Me.MeanLoadValue = load
            Me.MeanCEMValue = cems
            Me.MeanRefValue = rata
            Me.MeanDifference = diff
            Me.StandardDeviation = std
            Me.ConfidenceCoefficient = cc
            Me.TValue = t
        End Sub

#Region " Public Accessors "
        'These use 3 decimal place precision from the CEDR DataType

        'N (number of used runs)
        Public ReadOnly UsedRunCount As Integer = 0
        'The average adjusted Load level value
        Public ReadOnly MeanLoadValue As Nullable(Of Decimal)
        'The average adjusted CEMS level value
        Public ReadOnly MeanCEMValue As Nullable(Of Decimal)
        'The average adjusted RATA Reference level value
        Public ReadOnly MeanRefValue As Nullable(Of Decimal)
        'The average adjusted Difference level value
        Public ReadOnly MeanDifference As Nullable(Of Decimal)
        'The Standard Deviation of all Differences in Production mode
        Public ReadOnly StandardDeviation As Nullable(Of Decimal)

        'The ConfidenceCoefficient at that precision.  Requires a TValue at 3 precision.
        Public ReadOnly ConfidenceCoefficient As Nullable(Of Decimal)

        'The TValue with three decimals of precision
        Public ReadOnly TValue As Nullable(Of Decimal)
#End Region 'Public Accessors

    End Class

    ''' <summary>
    ''' Immutable result of RATATraverseDataListSummarized. Either mean is Nothing when no traverse
    ''' supplied that value.
    ''' </summary>
    Public Class RATATraverseDataStatSummary

        Private Sub New()
            'Can not make a RATATraverseDataStatSummary without specifying which RATATraverseData to use
        End Sub

        Friend Sub New(ByVal calcV As Nullable(Of Decimal), ByVal calcT As Nullable(Of Decimal))
            Me.MeanCalculatedVelocity = calcV
            Me.MeanTemperature = calcT
        End Sub

#Region " Public Accessors "
        'These use 3 decimal place precision from the CEDR DataType

        'The average calculated Velocity for the traverses included in the Flow Stack RATA Run being evaluated
        Public ReadOnly MeanCalculatedVelocity As Nullable(Of Decimal)
        'The average calculated Temperature for the traverses included in the Flow Stack RATA Run being evaluated
        Public ReadOnly MeanTemperature As Nullable(Of Decimal)

#End Region 'Public Accessors

    End Class

#End Region 'Public Classes

#Region " Public CONSTs "
    ''' <summary>
    ''' Every limit is compared inclusively (&lt;=), except the low-flow check in
    ''' RecalculateRATAData, which uses &lt;. The pass limits set the pass flags, and the smaller
    ''' FreqLimit values set the test frequency. Run time minimums are in minutes and compared with
    ''' RunDuration.TotalMinutes.
    ''' </summary>
    Public Const CONST_LowEmitter_ppm As Decimal = 250D
    Public Const CONST_LowEmitter_lbmmBtu As Decimal = 0.2D
    Public Const CONST_LowEmitter_fps As Decimal = 10D
    Public Const CONST_LowEmitter_mgscf As Decimal = 5D
    Public Const CONST_LowEmitter_BAFMax As Decimal = 1.111D
    Public Const CONST_LowEmitter_BAFMax_Hg As Decimal = 1.25D
    Public Const CONST_PassLimit_RA As Decimal = 10D
    Public Const CONST_PassLimit_RA_Hg As Decimal = 20D
    Public Const CONST_PassLimit_APS_ppm As Decimal = 15D
    Public Const CONST_PassLimit_APS_lbmmBtu As Decimal = 0.02D
    Public Const CONST_PassLimit_APS_CO2O2 As Decimal = 1D
    Public Const CONST_PassLimit_APS_H2O As Decimal = 1.5D
    Public Const CONST_PassLimit_APS_Flow As Decimal = 2D
    Public Const CONST_FreqLimit_RA As Decimal = 7.5D
    Public Const CONST_FreqLimit_APS_lbmmBtu As Decimal = 0.015D
    Public Const CONST_FreqLimit_APS_ppm As Decimal = 12D
    Public Const CONST_FreqLimit_APS_CO2O2 As Decimal = 0.7D
    Public Const CONST_FreqLimit_APS_H2O As Decimal = 1D
    Public Const CONST_FreqLimit_APS_Flow As Decimal = 1.5D
    Public Const CONST_RunTime_Min_Gas As Decimal = 21D
    Public Const CONST_RunTime_Min_Flow As Decimal = 5D
#End Region

#Region " Public Functions & Subs "

#Region " Mathmatical Calculation Functions "
    '------------------------------------------------------------------------------------------
    Public Function T0_025Value(ByVal Nminus1 As Integer) As Decimal
        'A unique function to calculate the Breeze defined 95% T-value (as a decimal)

        'Based on a two tailed 0.05 significance test table

        If Nminus1 < 1 Then Return Nothing

        ' Return Nothing in a Decimal function yields 0, so fewer than two runs give a t-value of
        ' 0. Degrees of freedom 30 to 39 and 40 to 59 each share one table value.
        Select Case Nminus1
            Case 1
                Return CDec(12.706)
            Case 2
                Return CDec(4.303)
            Case 3
                Return CDec(3.182)
            Case 4
                Return CDec(2.776)
            Case 5
                Return CDec(2.571)
            Case 6
                Return CDec(2.447)
            Case 7
                Return CDec(2.365)
            Case 8
                Return CDec(2.306)
            Case 9
                Return CDec(2.262)
            Case 10
                Return CDec(2.228)
            Case 11
                Return CDec(2.201)
            Case 12
                Return CDec(2.179)
            Case 13
                Return CDec(2.16)
            Case 14
                Return CDec(2.145)
            Case 15
                Return CDec(2.131)
            Case 16
                Return CDec(2.12)
            Case 17
                Return CDec(2.11)
            Case 18
                Return CDec(2.101)
            Case 19
                Return CDec(2.093)
            Case 20
                Return CDec(2.086)
            Case 21
                Return CDec(2.08)
            Case 22
                Return CDec(2.074)
            Case 23
                Return CDec(2.069)
            Case 24
                Return CDec(2.064)
            Case 25
                Return CDec(2.06)
            Case 26
                Return CDec(2.056)
            Case 27
                Return CDec(2.052)
            Case 28
                Return CDec(2.048)
            Case 29
                Return CDec(2.045)
            Case 30 To 39
                Return CDec(2.042)
            Case 40 To 59
                Return CDec(2.021)
            Case 60
                Return CDec(2)
            ' Every value of at least 1 is matched, so no path reaches End Function without a
            ' return.
            Case Is > 60
                Return CDec(1.96)
        End Select

        'There will always be a value found
    End Function

    Public Function StandardDeviation(ByVal differences As List(Of Decimal)) As Nullable(Of Decimal)
        'Uses previously calculated Differences
        'Less than 2 returns a Nothing
        If differences.Count < 2 Then Return Nothing

        'Get the number of differences being evaluated
        Dim n As Integer = differences.Count

        'Calculate the following
        '   Sum(Difference)
        '   SumSquared (Difference)
        Dim sumOfDiff As Decimal = 0D
        Dim sumOfDiffSquared As Decimal = 0D
        For Each d As Decimal In differences
            sumOfDiff += d
            sumOfDiffSquared += (d * d)
        Next

        'Use the "calculator" definition for standard deviation of a "Sample V{Difference[i]}" since this is a sample of possible Runs
        'Math.Sqrt(SumSquared(Difference[i]) - ((Sum(Difference[i])^2) / n)) / (n - 1))
        Dim squaredSumOfDiff As Decimal = sumOfDiff * sumOfDiff
        ' Sample standard deviation with n - 1. Example: differences 1, 2 and 3 give a sum of 6
        ' and a sum of squares of 14, then (14 - 36 / 3) / 2 = 1, whose root is 1. The quotient
        ' goes through Double for Math.Sqrt, so the result carries Double precision.
        Dim result As Double = Math.Sqrt(((sumOfDiffSquared - (squaredSumOfDiff / n)) / CDec(n - 1)))

        Dim stdDev As Nullable(Of Decimal) = New Decimal(result)

        'No rounding needed (Numeric(15,3))
        Return stdDev
    End Function

    ''' <summary>
    ''' CC = t × SD / √n. Example: 9 runs give t 2.306, and with SD 1 the CC is 2.306 / 3 ≈ 0.769.
    ''' Dividing by Math.Sqrt makes the arithmetic run in Double before CDec.
    ''' </summary>
    Public Function ConfidenceCoefficient(ByVal tValue As Decimal, ByVal StdDeviation As Decimal, ByVal n As Integer) As Nullable(Of Decimal)
        'Takes previously calculated statistical values
        'Takes a 0 or less n to return a Nothing
        If n < 1 Then Return Nothing
        'Take
        '   t0.025,N-1(Standard Deviation)
        ' divided by
        '   SQRT(n) 
        Dim result As Decimal = CDec((tValue * StdDeviation) / Math.Sqrt(n))

        'No rounding needed (Numeric(15,3))
        Return result
    End Function

    ''' <summary>
    ''' Example: dBar -2, CC 1 and mean reference 100 give (2 + 1) × 100 / 100 = 3. The sign of dBar
    ''' does not matter, but a negative mean reference gives a negative RA.
    ''' </summary>
    Public Function RelativeAccuracy(ByVal dBar As Decimal, ByVal cc As Decimal, ByVal rmBar As Decimal) As Nullable(Of Decimal)
        'Takes previously calculated values
        'Takes a 0 Mean RATA Value to return a Nothing
        If rmBar = 0D Then Return Nothing
        'Take
        '   ( |dBar| + |cc| )
        'And multiply this by 100 
        'And divide this by rmBar
        '   (|dBar| + |cc|) * 100 / Mean RATA Value   (Not rounded)
        Dim result As Decimal = ((Math.Abs(dBar) + Math.Abs(cc)) * 100D) / rmBar

        'No rounding needed (Numeric(26,2))
        Return result
    End Function

    ''' <summary>
    ''' Example: dBar -5 and a CEMs average of 100 give 1.050. With a positive average, the result
    ''' is never below 1. Halves round to even, so 1.0005 becomes 1.000.
    ''' </summary>
    Public Function BiasAdjustmentFactor(ByVal dBar As Decimal, ByVal CEMsAvg As Decimal) As Nullable(Of Decimal)
        'Takes previously calculated values
        'Takes a 0 CEMS average to return a Nothing
        '   THis value would never be 0 in live CEMS operation
        If CEMsAvg = 0D Then Return Nothing
        'Take
        '   1 + (Absolute(dBar) / CEMsAvg)
        'Then round this result to 3 decimals (per Breeze Formulas)
        Dim result As Decimal = Math.Round((1D + (Math.Abs(dBar) / CEMsAvg)) * 1000D) / 1000D

        'No rounding or safety checks needed (Numeric(4,3))
        Return result
    End Function

    ''' <summary>
    ''' The coefficients are the molecular weights divided by 100 because the percents are on a 0 to
    ''' 100 scale. Example: CO2 10 and O2 5 give 4.4 + 1.6 + 23.8 = 29.8.
    ''' </summary>
    Public Function DryMolecularWeight(ByVal CO2Percent As Decimal, ByVal O2Percent As Decimal) As Decimal
        'Percent values should not be greater than 100%
        'Take the Molecular Weight of each component
        '   CO2 (44), O2 (32), N2 (28)
        'And multiply each by its percent concentration
        'Whatever N2 percentage is left is calculated by 100 - %CO2 - %O2
        '    (44 * %CO2) + (32 * %O2) + (28 * (100 - %CO2 - %O2))
        Dim result As Decimal = (0.44D * CO2Percent) + (0.32D * O2Percent) + (0.28D * (100D - CO2Percent - O2Percent))

        'only rounded in the final calculation (Numeric(4,2))
        Return result
    End Function

    ''' <summary>
    ''' Example: a dry weight of 29.8 with 10 percent moisture gives 26.82 + 1.8 = 28.62.
    ''' </summary>
    Public Function WetMolecularWeight(ByVal MWDry As Decimal, ByVal MoisturePercent As Decimal) As Decimal
        'Percent of moisture will never be over 100%
        '   (MWDry * ((100 - %Moisture) / 100)) + (18 * (%Moisture / 100)
        Dim result As Decimal = (MWDry * ((100D - MoisturePercent) / 100D)) + (18D * (MoisturePercent / 100D))

        'only rounded in the final calculation (Numeric(4,2))
        Return result
    End Function

    ''' <summary>
    ''' Example: 300 gives 760, or 573 with useMetric.
    ''' </summary>
    Public Function AbsoluteTemperature(ByVal temp As Decimal, Optional ByVal useMetric As Boolean = False) As Decimal
        'Safety against impossible temperatures happens elsewhere
        '   Add the conversion amount to the value
        Dim conversion As Decimal = 460D
        If useMetric Then conversion = 273D
        Dim result As Decimal = temp + conversion

        'only rounded in the final calculation (Numeric(5,1))
        Return result
    End Function

    ''' <summary>
    ''' The static pressure is divided by 13.6 whatever useMetric is. Example: barometric 29.5 and
    ''' static -1.36 give 29.4.
    ''' </summary>
    Public Function AbsolutePressure(ByVal bar As Decimal, ByVal stat As Decimal, Optional ByVal useMetric As Boolean = False) As Decimal
        'Safety against impossible pressures happens elsewhere
        '   Add the conversion amount to the value (13.6 for both metric and English)
        Dim result As Decimal = bar + (stat / 13.6D)

        'only rounded in the final calculation (Numeric(4,2))
        Return result
    End Function

    ''' <summary>
    ''' Example in English units: velocity 50, area 100, Ps 29.92 and Ts 528 give 18,000,000 per
    ''' hour, since the pressure and temperature ratios cancel. A zero Ts throws
    ''' DivideByZeroException.
    ''' </summary>
    Public Function WetStackFlow(ByVal vs As Decimal, ByVal A As Decimal, ByVal Ps As Decimal, ByVal Ts As Decimal, Optional ByVal useMetric As Boolean = False) As Decimal
        'Safety against impossible values happens elsewhere
        '(3600 * Vs * A) * (528 * Ps)/(Ts * 29.92) in English.  This takes it in to units in cubic feet per hour
        '(3600 * Vs * A) * (293 * Ps)/(Ts * 760) in Metric.  This takes it into units of cubic meters per hour
        Dim stdPressure As Decimal = 29.92D
        Dim stdTemperature As Decimal = 528D
        If useMetric Then
            stdPressure = 760D
            stdTemperature = 293D
        End If
        Dim result As Decimal = ((3600D * vs) * A) * ((stdTemperature * Ps) / (Ts * stdPressure))

        'only rounded in the final calculation (Numeric(26,0))
        Return result
    End Function

    ''' <summary>
    ''' Throws ArgumentException when neither pressure form is given, and uses diffP when both are.
    ''' Example: coefficient 1, diffP 4, Ts 900, Ps 30 and Ms 30 give 85.49 × 2 × 1 = 170.98. A zero
    ''' Ps or Ms throws in the Decimal division.
    ''' </summary>
    Public Function StackVelocity(ByVal Cp_or_F2_Coeff As Decimal, ByVal diffP As Nullable(Of Decimal), ByVal diffPRoot As Nullable(Of Decimal), ByVal Ts As Decimal, ByVal Ps As Decimal, ByVal Ms As Decimal, Optional ByVal yaw As Decimal = 0D, Optional ByVal pitch As Decimal = 0D, Optional ByVal useMetric As Boolean = False) As Decimal
        'Safety against impossible values happens elsewhere
        'Need either a diffP or a diffP sqrt that has a value
        If Not diffP.HasValue AndAlso Not diffPRoot.HasValue Then Throw New ArgumentException
        'Use the value passed for the value that will be evaluated in the formula
        '   Needs to have sqrt applied to the value if it is a diffP
        'This value is adjusted by the cosine of the yaw angle and adjusted by the cosine of the pitch angle (degrees converted to radians)
        '(85.49 * Cp * diffPRoot * Sqrt(Ts / (Ps * Ms))) * cosine(yaw * pi () / 180) * cosine(pitch * pi () / 180)
        'Metric uses 34.97 in place of 85.49
        Dim PitotToThis As Decimal = 85.49D
        If useMetric Then PitotToThis = 34.97D

        'get the value from one of the entries
        Dim pitotNum As Decimal = 0D
        If diffP.HasValue Then
            pitotNum = CDec(Math.Sqrt(diffP.GetValueOrDefault))
        Else
            pitotNum = diffPRoot.GetValueOrDefault
        End If

        'For the trig functions
        'Do the conversion from degree to radians in the call
        Dim yawr As Double = (Math.PI * yaw) / 180D
        Dim pitchr As Double = (Math.PI * pitch) / 180D

        'Do all the math
        '   First the velocity in m/s or fps (depending on the units of Ps)
        '   Then adjust for the yaw and pitch angle of the Pitot
        Dim result As Double = (PitotToThis * Cp_or_F2_Coeff * pitotNum) * Math.Sqrt(Ts / (Ps * Ms)) * Math.Cos(yawr) * Math.Cos(pitchr)

        'rounded to 2 decimal places (Numeric(26,2))
        Return CDec(Math.Round(result, 2))
    End Function
#End Region

    '------------------------------------------------------------------------------------------
    Public Sub OrderRATARunDataList(ByVal rrd As List(Of RATARunData))
        'Puts RATA run data in time order across all Levels and Test Numbers
        'Uses the RATARunDataTimeComparer to do the sort

        If rrd Is Nothing Then
            Return
        End If

        'RATARunDataTimeComparer implements the interface to provide the Sort() expected comparer method
        Dim rrdtc As New RATARunDataTimeComparer()
        ' List.Sort is not stable, so runs that compare equal may come out in either order.
        ' RunNumber breaks ties only between runs with no date and no time at all, and it is
        ' overwritten right after the sort.
        rrd.Sort(rrdtc)

        'Update the RunNumber as all Reference Method Run Numbers do not over lap 
        'StartAt == 0; Increments == 1; RunNumber = Index + 1
        For i As Integer = 0 To rrd.Count - 1
            ' Renumbering makes RunNumber follow time order across all levels and test numbers.
            rrd(i).RunNumber = i + 1
        Next

    End Sub

    '------------------------------------------------------------------------------------------
    Public Function RATARunDataListSummarized(ByVal rrdList As List(Of RATARunData)) As RATARunDataStatSummary
        'Calculates best fit for all statistical values for a group of Differences from RATA data
        'If any of the values can not be used in the calculation omit the result
        '   only return the statistical values if the values being used > 1
        'Use only Complete & Production RATA Runs

        If rrdList Is Nothing Then Return Nothing

        'Values for calculations
        Dim i As Integer = 0
        Dim diffPortion As New List(Of Decimal)
        Dim CEM As Decimal = 0D
        Dim rataref As Decimal = 0D
        Dim load As Decimal = 0D
        Dim total As Decimal = 0D

        'Use only Runs that have a Difference and a Load
        For Each rrd As RATARunData In rrdList

            If rrd Is Nothing OrElse rrd.RunStatusCode <> RunStatusCodeType.CompProduction Then
                Continue For
            End If

            If Not rrd.Difference_.HasValue Then
                Continue For
            End If

            If Not rrd.GrossUnitLoad_.HasValue Then
                Continue For
            End If

            'This one Run is ready to go
            i += 1

            'Perform the calculations
            CEM += rrd.CemValue_.GetValueOrDefault
            ' CEM and reference values are not checked. A run missing either one still counts in i
            ' and adds 0 to that sum.
            rataref += rrd.RATAReferenceValue_.GetValueOrDefault
            load += rrd.GrossUnitLoad_.GetValueOrDefault
            total += rrd.Difference_.GetValueOrDefault
            diffPortion.Add(rrd.Difference_.GetValueOrDefault)

        Next

        ' A null list returns Nothing, but an empty or fully filtered list returns a summary with
        ' UsedRunCount 0 and all values Nothing. With one run, the sums already equal that run's
        ' values and no statistics are produced.
        If i = 0 Then ' None of the Runs were good
            'If there were no valid RATA Runs there should be no output
            Return New RATARunDataStatSummary(0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ElseIf i = 1 Then  'Only one Run
            'When there is only one run return that data
            Return New RATARunDataStatSummary(1, load, CEM, rataref, total, Nothing, Nothing, Nothing)

        Else  'More than one run

            'Get the TValue for the number of runs being used
            Dim tValue As Decimal = T0_025Value(i - 1)

            'Get the StdDeviation For the number of runs being used
            Dim stdDeviation As Nullable(Of Decimal) = StandardDeviation(diffPortion)

            ' From two runs on, diffPortion holds i values, so StandardDeviation always returns a
            ' value here. The t-value uses i - 1 degrees of freedom; for example, 9 runs use the
            ' entry for 8.
            Return New RATARunDataStatSummary(i,
                                        New Decimal?(load / i),
                                        New Decimal?(CEM / i),
                                        New Decimal?(rataref / i),
                                        New Decimal?(total / i),
                                        stdDeviation,
                                        ConfidenceCoefficient(tValue, stdDeviation.GetValueOrDefault, i),
                                        New Decimal?(tValue))

        End If

    End Function

    ''' <summary>
    ''' Velocity and temperature are counted separately, so each mean covers only traverses that
    ''' have that value. For example, velocities 40, 50 and one missing give 45. A mean with no
    ''' values stays Nothing instead of dividing by zero.
    ''' </summary>
    Public Function RATATraverseDataListSummarized(ByVal rtdList As List(Of RATATraverseData)) As RATATraverseDataStatSummary
        'Mean calculated values used when evaluating the Flow Reference Method (no checks needed)

        If rtdList Is Nothing Then Return Nothing

        'Values for calculations
        Dim validV As Integer = 0
        Dim nV As Decimal = 0D
        Dim validT As Integer = 0
        Dim nT As Decimal = 0D

        'Sum the Velocity and Temperature values that are there
        For Each rtd As RATATraverseData In rtdList

            If rtd Is Nothing Then
                Continue For
            End If

            If rtd.CalculatedVelocity_.HasValue Then
                'This one is ready to go
                validV += 1

                'Perform the calculation
                nV += rtd.CalculatedVelocity_.GetValueOrDefault

            End If

            If rtd.TStackTemperature_.HasValue Then
                'This one is ready to go
                validT += 1

                'Perform the calculation
                nT += rtd.TStackTemperature_.GetValueOrDefault

            End If
        Next

        Dim meanCalcV As Nullable(Of Decimal) = Nothing
        Dim meanCalcT As Nullable(Of Decimal) = Nothing

        If validV <> 0 Then meanCalcV = New Decimal?(nV / validV)
        If validT <> 0 Then meanCalcT = New Decimal?(nT / validT)

        Return New RATATraverseDataStatSummary(meanCalcV, meanCalcT)

    End Function

    ''' <summary>
    ''' Recomputes one traverse's CalculatedVelocity_ from its own readings and the run's pressures
    ''' and gas percentages. Any missing input clears CalculatedVelocity_, so
    ''' RATATraverseDataListSummarized averages only traverses with a current velocity.
    ''' </summary>
    Public Sub RecalculateRATATraverseData(ByVal frrd As FlowRATARunData, ByVal rtd As RATATraverseData)
        '{'Safety check' against nulls (rtd only)
        If rtd Is Nothing Then Return

        'Recalculate the data prep values for this RATATraverseData

        'Need valid values in the following FlowRATARunData
        '   BarometricPressure_
        '   StaticStackPressure_
        '   PercentO2_
        '   PercentCO2_
        '   PercentMoisture_

        'Need several valid values in the RATATraverseData
        '   VelocityCalibrationCoefficient_
        '   TStackTemperature_
        '   AvgSquareVelDiffPressure_ ((If null, then AvgVelDiffPressure_

        If frrd IsNot Nothing AndAlso frrd.BarometricPressure_.HasValue AndAlso frrd.StaticStackPressure_.HasValue AndAlso frrd.PercentO2_.HasValue AndAlso frrd.PercentCO2_.HasValue AndAlso frrd.PercentMoisture_.HasValue Then
            'Must have either Square Root diff Pressure or diff pressure to work from
            If rtd.AvgSquareVelDiffPressure_.HasValue OrElse rtd.AvgVelDiffPressure_.HasValue Then
                'Must have a velocity Calibration Coefficient
                If rtd.VelocityCalibrationCoefficient_.HasValue AndAlso rtd.TStackTemperature_.HasValue Then

                    'Everythign is OK
                    'First the simple calculations needed, then the more involved ones
                    Dim MWD As Decimal = DataPrep_RATA.DryMolecularWeight(frrd.PercentCO2_.GetValueOrDefault, frrd.PercentO2_.GetValueOrDefault)
                    Dim MWW As Decimal = DataPrep_RATA.WetMolecularWeight(MWD, frrd.PercentMoisture_.GetValueOrDefault)
                    Dim Ps As Decimal = DataPrep_RATA.AbsolutePressure(frrd.BarometricPressure_.GetValueOrDefault, frrd.StaticStackPressure_.GetValueOrDefault)
                    Dim Ts As Decimal = DataPrep_RATA.AbsoluteTemperature(rtd.TStackTemperature_.GetValueOrDefault)

                    'Get the Velocity value first since this requiers the most values
                    Dim velV As Decimal = DataPrep_RATA.StackVelocity(rtd.VelocityCalibrationCoefficient_.GetValueOrDefault, rtd.AvgVelDiffPressure_, rtd.AvgSquareVelDiffPressure_, Ts, Ps, MWW, rtd.YawAngle_.GetValueOrDefault, rtd.PitchAngle_.GetValueOrDefault)
                    ' StackVelocity uses AvgVelDiffPressure_ whenever it has a value, and uses
                    ' AvgSquareVelDiffPressure_ only when it does not. A missing yaw or pitch
                    ' counts as 0 degrees, a cosine factor of 1. All inputs are taken in English
                    ' units.
                    velV = Math.Round(velV, 2)
                    rtd.CalculatedVelocity_ = velV
                    ' Returning here skips the clearing below.
                    Return
                End If
            End If
        End If

        'If all else fails, reset the calculated value
        rtd.CalculatedVelocity_ = Nothing
        '}
    End Sub

    ''' <summary>
    ''' Reads each traverse's stored CalculatedVelocity_ and TStackTemperature_ without recomputing
    ''' them, so current velocities need RecalculateRATATraverseData to run on the traverses first.
    ''' </summary>
    Public Sub RecalculateFlowRATARunData(ByVal rsd As RATASummaryData, ByVal frrd As FlowRATARunData)
        '{'Safety check against nulls (frrd only)
        If frrd Is Nothing Then Return

        'This function recalculates all of the RATA Run Level data prep values
        'The values change with:
        '   UpdateEdit to individual Runs
        'The values also depend on as RATASummaryData value that may change (at the RATAData level)
        '   stack area

        Dim mwd As Decimal = 0D
        Dim mww As Decimal = 0D

        'Data values are
        'FlowRATARun.AverageStackFlowRate_ (Numeric(7, 0))
        'FlowRATARun.AvgVelocityWithoutWallEffects_ (Numeric(6, 2))
        'FlowRATARun.AverageVelocityWithWallEffects_ (Numeric(6, 2)) value will always be clear since Wall Effect Adjustment is no longer necessay
        'FlowRATARun.WetMolecularWeight_ (Numeric(4, 2))
        'FlowRATARun.DryMolecularWeight_ (Numeric(4, 2))

        'First set of dependancy - O2 & CO2
        '   DMW requires:  O2 and CO2 
        '           WMW requires O2 & CO2 and MOI
        If frrd.PercentCO2_.HasValue AndAlso frrd.PercentO2_.HasValue Then
            'We need to calculate the Dry Molecular Weight first
            mwd = DataPrep_RATA.DryMolecularWeight(frrd.PercentCO2_.GetValueOrDefault, frrd.PercentO2_.GetValueOrDefault)
            ' Example: CO2 10 and O2 5 give a dry weight of 29.8.
            frrd.DryMolecularWeight_ = Math.Round(mwd, 2)
        Else
            'Since we were misisng some values clear all calculated values in this dependency
            '   The Grid will reflect the change by being blank on display
            frrd.DryMolecularWeight_ = Nothing
        End If
        'Still only one dependancy
        If frrd.DryMolecularWeight_.HasValue AndAlso frrd.PercentMoisture_.HasValue Then
            'We can now calculate Wet Molecular Weight
            mww = DataPrep_RATA.WetMolecularWeight(mwd, frrd.PercentMoisture_.GetValueOrDefault)
            ' The wet weight is built from the unrounded mwd, not the stored 2-place value. The
            ' HasValue check above relies on the dry step having run earlier in this call.
            ' Example: dry 29.8 with 10 percent moisture gives 28.62.
            frrd.WetMolecularWeight_ = Math.Round(mww, 2)
        Else
            'Since we were misisng some values clear all calculated values in this dependency
            '   The Grid will reflect the change by being blank on display
            frrd.WetMolecularWeight_ = Nothing
        End If

        'Get the summary of the RATATraverseData
        Dim rttDSS As RATATraverseDataStatSummary = DataPrep_RATA.RATATraverseDataListSummarized(frrd.RATATraverseData)

        'Need valid values for
        '   rsd.StackArea_
        '   frrd.AvgVelocityWithoutWallEffects_  (Number from above)
        '   >= 0
        '   frrd.BarometricPressure_
        '   frrd.StaticStackPressure_
        'Need a valid value for 
        '   Ts
        '   Ps
        '   V
        '   A 
        Dim Ts As Decimal = 0D
        Dim Ps As Decimal = 0D
        Dim v As Decimal = 0D
        Dim a As Decimal = 0D

        ' The mean temperature is averaged in raw degrees and made absolute only afterwards. It
        ' and the mean velocity may cover different traverses.
        If rttDSS IsNot Nothing AndAlso rttDSS.MeanCalculatedVelocity.HasValue Then
            'As of 16Jan2009 things have changed from the data maanged in the forms
            '   Metric CEMS systems (and non-Metric CEMs systems) are no longer forced to use square data
            '   Therefore the precision for AverageVelocityWithWallEffects_ is changed from the 3 
            '   decimal place no value to the 2 decimal place and no longer needs rounding from the given data.
            'This part is bypassed to there is no value to rsd.AverageVelocityWithWallEffects_

            'Plain average of the RATATraverse values, rounded to 2 decimal places (Numeric(6, 2))
            Dim avgVel As Decimal = Math.Round(rttDSS.MeanCalculatedVelocity.GetValueOrDefault, 2)
            frrd.AvgVelocityWithoutWallEffects_ = Math.Round(avgVel, 2)

            frrd.AverageVelocityWithWallEffects_ = Nothing

        Else
            'If MeanCalculatedVelocity is Nothing that means the following data is not being shown
            '   AvgVelocityWithWallEffects_ and AverageStackFlowRate_
            'Also set the value to erase the AvgVelocityWithoutWallEffects_ value (Numeric(6,2))
            frrd.AvgVelocityWithoutWallEffects_ = Nothing
            frrd.AverageVelocityWithWallEffects_ = Nothing
            ' The flow rate is cleared here and again below, because the flow condition needs
            ' AvgVelocityWithoutWallEffects_.
            frrd.AverageStackFlowRate_ = Nothing
        End If

        'Get the value for WetStackFlow_ (Numeric(7, 0))

        If rsd IsNot Nothing AndAlso rsd.StackArea_.HasValue AndAlso frrd.AvgVelocityWithoutWallEffects_.HasValue AndAlso frrd.AvgVelocityWithoutWallEffects_.Value >= 0 _
        AndAlso frrd.BarometricPressure_.HasValue AndAlso frrd.StaticStackPressure_.HasValue AndAlso rttDSS IsNot Nothing AndAlso rttDSS.MeanTemperature.HasValue Then
            'If all conditions are OK begin to calculate
            '   First in line are the more dependancy free parts of the statistical data
            Ts = DataPrep_RATA.AbsoluteTemperature(rttDSS.MeanTemperature.GetValueOrDefault)
            ' Ts and Ps are in English units, so WetStackFlow returns cubic feet per hour.
            ' Rounding to the nearest thousand uses Decimal round-half-to-even: 1,234,567 becomes
            ' 1,235,000 and 1,234,500 becomes 1,234,000. A negative velocity leaves the flow rate
            ' Nothing.
            Ps = DataPrep_RATA.AbsolutePressure(frrd.BarometricPressure_.GetValueOrDefault, frrd.StaticStackPressure_.GetValueOrDefault)
            'Get the Area of the Stack
            a = rsd.StackArea_.GetValueOrDefault
            'Get the Velocity in the Stack
            v = frrd.AvgVelocityWithoutWallEffects_.GetValueOrDefault

            'Get the StackFlow rate in Cubic Feet per Hour
            Dim hourlyFlow As Decimal = DataPrep_RATA.WetStackFlow(v, a, Ps, Ts)

            'Round this to the nearest thousand (Numeric(7,0))
            frrd.AverageStackFlowRate_ = Math.Round(hourlyFlow / 1000, 0) * 1000

        Else
            'Just in case we can not calculate this Null it out
            frrd.AverageStackFlowRate_ = Nothing
        End If
        '}
    End Sub

    ''' <summary>
    ''' Recomputes one level's means, statistics, pass flags, APS indicator and BAF from its runs.
    ''' The rules depend on msd.SystemTypeCode, and for Flow also on rsd.StackArea_.
    ''' </summary>
    Public Sub RecalculateRATASummaryData(ByVal msd As MonitoringSystemData, ByVal rsd As RATASummaryData)
        'Will recalculate: values for RATASummaryData based upon a given RATARunData

        If rsd Is Nothing Then Return

        'Get all of the Runs data (level and test Number already arenged by called)
        Dim UsedRuns As New List(Of RATARunData)

        If rsd.RATARunData IsNot Nothing Then
            ' This filter adds a RunDuration requirement on top of the ones
            ' RATARunDataListSummarized applies itself, so UsedRunCount counts only runs with a
            ' duration.
            For Each rrd As RATARunData In rsd.RATARunData
                'Add only 'Complete/Production' Runs with a Difference, a Load and a Duration
                If rrd.RunStatusCode = RunStatusCodeType.CompProduction AndAlso rrd.Difference_.HasValue AndAlso rrd.GrossUnitLoad_.HasValue AndAlso rrd.RunDuration.HasValue Then
                    UsedRuns.Add(rrd)
                End If
            Next
        End If

        'Get the stat value summary
        Dim rrdDSS As RATARunDataStatSummary = DataPrep_RATA.RATARunDataListSummarized(UsedRuns)

        If rrdDSS Is Nothing Then
            'Nothing could be summarized, clear all calculated values
            rsd.APSIndicator = XmlQACert.IndicatorType.Missing
            rsd.AverageGrossUnitLoad_ = Nothing
            rsd.MeanCEMValue_ = Nothing
            rsd.MeanRATAReferenceValue_ = Nothing
            rsd.MeanDifference_ = Nothing
            rsd.StandardDeviationDifference_ = Nothing
            rsd.ConfidenceCoefficient_ = Nothing
            rsd.TValue_ = Nothing
            rsd.APSIndicator = XmlQACert.IndicatorType.Missing
            rsd.RelativeAccuracy_ = Nothing
            rsd.BiasAdjustmentFactor_ = Nothing
            Return
        End If

        'Will then populate values based on the required rounding
        '   averages:=?Numeric(26, 1)
        '   means:  =?Numeric(15, 3)
        '   STD,CC,RA,BAF: Numeric(26,2)
        '   T:=?Numeric(6, 3)

        'Need variables for all of the resultant values
        Dim aglValue As Nullable(Of Decimal) = Nothing
        Dim meanCEMValue As Nullable(Of Decimal) = Nothing
        Dim meanRefValue As Nullable(Of Decimal) = Nothing
        Dim meanDiffValue As Nullable(Of Decimal) = Nothing
        Dim lowEmitter As Boolean = False
        Dim rataPasses As Boolean = False
        Dim apsV As Boolean = False
        Dim rataV As Boolean = False
        Dim apsMeetsFreqLimit As Boolean = False
        Dim rataAPS As Nullable(Of Decimal) = Nothing
        Dim BAFact As Nullable(Of Decimal) = Nothing
        Dim CC As Nullable(Of Decimal) = Nothing
        Dim minLng As Decimal = CONST_RunTime_Min_Gas

        With rrdDSS

            ' The Relative Accuracy and its flags must be set before the system-type Select,
            ' because the Flow case reads rataPasses.
            If .MeanDifference.HasValue AndAlso .ConfidenceCoefficient.HasValue AndAlso .MeanRefValue.HasValue Then
                rataAPS = DataPrep_RATA.RelativeAccuracy(.MeanDifference.Value, .ConfidenceCoefficient.Value, .MeanRefValue.Value)

                If rataAPS.HasValue Then
                    'Round the value to 2 decimal places
                    rataAPS = Math.Round(rataAPS.Value * 100) / 100
                    ' Both limits are inclusive: an RA of exactly 10.00 passes, and exactly 7.50
                    ' meets the frequency limit. The value is rounded to 2 places first with
                    ' Decimal Math.Round, which rounds halves to even, so 7.505 becomes 7.50.
                    rataPasses = rataAPS.Value <= CONST_PassLimit_RA
                    rataV = rataAPS.Value <= CONST_FreqLimit_RA
                End If
            End If

            ' Math.Round without a digit count rounds the mean load to a whole number.
            If .MeanLoadValue.HasValue Then aglValue = Math.Round(.MeanLoadValue.GetValueOrDefault)

            If .MeanCEMValue.HasValue Then meanCEMValue = Math.Round(.MeanCEMValue.Value * 1000) / 1000

            If .MeanRefValue.HasValue Then meanRefValue = Math.Round(.MeanRefValue.Value * 1000) / 1000

            If .MeanDifference.HasValue Then meanDiffValue = Math.Round(.MeanDifference.Value * 1000) / 1000

            ' GAS, NOXE and NOXP have no alternate specification, so apsV and apsMeetsFreqLimit stay False for
            ' them.
            Select Case msd.SystemTypeCode
                Case SystemTypeCodeType.NOX
                    'Low emitter rules in lbmmBtu
                    If .MeanRefValue.HasValue AndAlso .MeanRefValue.Value <= CONST_LowEmitter_lbmmBtu Then
                        lowEmitter = True

                        apsV = If(.MeanDifference.HasValue, Math.Abs(.MeanDifference.Value) <= CONST_PassLimit_APS_lbmmBtu, False)
                        apsMeetsFreqLimit = If(.MeanDifference.HasValue, Math.Abs(.MeanDifference.Value) <= CONST_FreqLimit_APS_lbmmBtu, False)
                    End If
                Case SystemTypeCodeType.NOXC, SystemTypeCodeType.SO2
                    'Low emitter rules in ppm
                    If .MeanRefValue.HasValue AndAlso .MeanRefValue.Value <= CONST_LowEmitter_ppm Then
                        lowEmitter = True

                        apsV = If(.MeanDifference.HasValue, Math.Abs(.MeanDifference.Value) <= CONST_PassLimit_APS_ppm, False)
                        apsMeetsFreqLimit = If(.MeanDifference.HasValue, Math.Abs(.MeanDifference.Value) <= CONST_FreqLimit_APS_ppm, False)
                    End If
                Case SystemTypeCodeType.CO2, SystemTypeCodeType.O2
                    'RATA CO2, RATA O2
                    apsV = If(.MeanDifference.HasValue, Math.Abs(.MeanDifference.Value) <= CONST_PassLimit_APS_CO2O2, False)
                    apsMeetsFreqLimit = If(.MeanDifference.HasValue, Math.Abs(.MeanDifference.Value) <= CONST_FreqLimit_APS_CO2O2, False)
                Case SystemTypeCodeType.H2O, SystemTypeCodeType.H2OM
                    'RATA H2O, RATA H2O Manual
                    apsV = If(.MeanDifference.HasValue, Math.Abs(.MeanDifference.Value) <= CONST_PassLimit_APS_H2O, False)
                    apsMeetsFreqLimit = If(.MeanDifference.HasValue, Math.Abs(.MeanDifference.Value) <= CONST_FreqLimit_APS_H2O, False)
                Case SystemTypeCodeType.Flow
                    'Flow Runs have a shorter minimum run time
                    minLng = CONST_RunTime_Min_Flow
                    'Low flow rules in fps when the Relative Accuracy does not pass
                    If Not rataPasses Then
                        If .MeanRefValue.HasValue AndAlso .MeanDifference.HasValue AndAlso rsd.StackArea_.HasValue Then
                            ' The reference and difference are divided by 3600 times the stack
                            ' area before being compared with the fps limits. A missing
                            ' StackArea_ leaves apsV and apsMeetsFreqLimit False, and a zero StackArea_ throws
                            ' DivideByZeroException.
                            Dim refFps As Decimal = .MeanRefValue.Value / (3600D * rsd.StackArea_.Value)
                            Dim diffFps As Decimal = .MeanDifference.Value / (3600D * rsd.StackArea_.Value)
                            If refFps <= CONST_LowEmitter_fps Then
                                apsV = Math.Abs(diffFps) <= CONST_PassLimit_APS_Flow
                                apsMeetsFreqLimit = Math.Abs(diffFps) <= CONST_FreqLimit_APS_Flow
                            End If
                        End If
                    End If
                Case SystemTypeCodeType.GAS
                Case SystemTypeCodeType.NOXE
                Case SystemTypeCodeType.NOXP
            End Select

            ' CC is rounded to 3 places before the BAF test and before it is stored, while
            ' StandardDeviation and TValue are stored as computed.
            If .ConfidenceCoefficient.HasValue Then CC = Math.Round(.ConfidenceCoefficient.Value * 1000) / 1000

            ' The test compares the signed mean difference, rounded to 3 places, with the absolute
            ' confidence coefficient. So whenever a CC exists, any negative mean difference gives
            ' a BAF of exactly 1. A CC exists only when at least two runs were used.
            If CC.HasValue AndAlso .MeanDifference.HasValue AndAlso meanDiffValue.Value <= Math.Abs(CC.Value) Then
                'Special condition where the Difference (Bias) is not more than the Confidence co-efficent
                '   Then the BiasAdjustmentFactor is set to One
                BAFact = 1D
            Else
                'Handle potential BiasAdjustmentFactor
                If msd.SystemTypeCode = SystemTypeCodeType.CO2 OrElse msd.SystemTypeCode = SystemTypeCodeType.H2O OrElse msd.SystemTypeCode = SystemTypeCodeType.H2OM OrElse msd.SystemTypeCode = SystemTypeCodeType.O2 Then
                    'these are systems where BAF is not calculated
                    If .MeanCEMValue.HasValue Then BAFact = 1D
                Else
                    'This system has a BAF
                    If .MeanCEMValue.HasValue Then BAFact = DataPrep_RATA.BiasAdjustmentFactor(.MeanDifference.Value, .MeanCEMValue.Value)
                End If
            End If

            'Check the BAF for Low Emitters
            If BAFact.HasValue Then
                ' Rounding happens before the low-emitter cap, so the cap compares the 3-place
                ' value: 1.111 stays and 1.112 becomes 1.111. lowEmitter is only ever set for NOX,
                ' NOXC and SO2.
                BAFact = Math.Round(BAFact.Value * 1000) / 1000
                If lowEmitter AndAlso BAFact.Value > CONST_LowEmitter_BAFMax Then
                    'The values is over the allowed bounds for a low emitter
                    'Set BAF to max
                    BAFact = CONST_LowEmitter_BAFMax
                End If
            End If

            '"Cannot mark as successful RATA if less than 9 Operating Level runs are used in calculations or if any one Run is not at least the minimum duration."
            If .UsedRunCount < 9 Then
                'Force them to be false in those non-ready instances
                rataPasses = False
                ' rataV and apsMeetsFreqLimit are left as they are, because they are read only when rataPasses is
                ' True, and this branch rules that out.
                apsV = False
            Else
                'Now check all of the runs duration times
                For Each rrd As RATARunData In UsedRuns
                    ' RunDuration always has a value here because UsedRuns admits only runs with
                    ' one. A single run shorter than 21 minutes (5 for Flow) clears both pass
                    ' flags, so the loop stops at the first.
                    If rrd.RunDuration.Value.TotalMinutes < minLng Then
                        rataPasses = False
                        apsV = False
                        Exit For
                    End If
                Next
            End If
        End With

        'Add all of these calculated values to the RATASummaryData
        rsd.AverageGrossUnitLoad_ = aglValue 'Numeric(26,1)
        rsd.MeanCEMValue_ = meanCEMValue 'Numeric(15,3)
        rsd.MeanRATAReferenceValue_ = meanRefValue 'Numeric(15,3)
        rsd.MeanDifference_ = meanDiffValue 'Numeric(15,3)
        rsd.StandardDeviationDifference_ = rrdDSS.StandardDeviation 'Numeric(26,2)
        rsd.ConfidenceCoefficient_ = CC 'Numeric(26,2)
        rsd.TValue_ = rrdDSS.TValue 'Numeric(6,3)
        If rataPasses AndAlso rataAPS.HasValue Then
            'The Relative Accuracy passes
            If rataV Then
                rsd.APSIndicator = XmlQACert.IndicatorType.Passed
            ElseIf apsMeetsFreqLimit Then
                rsd.APSIndicator = XmlQACert.IndicatorType.Failed
            Else
                rsd.APSIndicator = XmlQACert.IndicatorType.Passed
            End If
        ElseIf apsV AndAlso Not rataPasses Then
            'Only the alternate specification passes
            rsd.APSIndicator = XmlQACert.IndicatorType.Failed
        Else
            rsd.APSIndicator = XmlQACert.IndicatorType.Passed
        End If
        rsd.RelativeAccuracy_ = rataAPS 'Numeric(26,2)
        ' A BAF is stored only when the RA or the alternate specification still passes after the
        ' run count and duration checks. RecalculateRATAData accepts a level without a BAF only if
        ' its APSIndicator is Failed.
        If rataPasses OrElse apsV Then
            rsd.BiasAdjustmentFactor_ = BAFact 'Numeric(4,3)
        Else
            rsd.BiasAdjustmentFactor_ = Nothing 'Numeric(4,3)
        End If

    End Sub

    Public Sub RecalculateRATAData(ByVal msd As MonitoringSystemData, ByVal mld As MonitoringLoadData, ByVal rd As RATAData, Optional ByVal isOzoneSeasonOnly As Boolean = False, Optional ByVal flagSingleLoadFreq As Boolean = False)
        'Will recalculate: values for RATAData based upon its RATASummaryData
        If rd Is Nothing Then Return

        'The largest Relative Accuracy of all levels
        Dim RAPS As Nullable(Of Decimal) = Nothing
        'Set the asumption to true for the check in the loop
        Dim qualBAF As Boolean = True
        Dim bAFHigh As Nullable(Of Decimal) = Nothing

        'Frequency checks for Relative Accuracy and the alternate specification
        Dim fRA As Nullable(Of Boolean) = Nothing
        Dim fAPS As Nullable(Of Boolean) = Nothing

        ' Seeding from the only level means a single-level RATA reports that level's BAF even when
        ' its operating level is not a normal level of mld.
        If rd.RATASummaryData.Count = 1 Then bAFHigh = rd.RATASummaryData(0).BiasAdjustmentFactor_

        For Each rsd As RATASummaryData In rd.RATASummaryData

            'Finds the largest RA_APS and maps it to the RATAData level
            'Do not overrid a higher value with a lower value
            If RAPS.HasValue Then
                If rsd.RelativeAccuracy_.HasValue AndAlso rsd.RelativeAccuracy_.Value > RAPS.Value Then
                    RAPS = rsd.RelativeAccuracy_
                End If
            Else
                ' While no value is held yet, the level's RA is taken even when it is Nothing, so
                ' a later level can still fill it. The result is the largest RA among levels that
                ' have one, or Nothing if none do.
                RAPS = rsd.RelativeAccuracy_
            End If

            'Every level needs a BAF or a Failed APSIndicator
            qualBAF = qualBAF AndAlso (rsd.BiasAdjustmentFactor_.HasValue OrElse rsd.APSIndicator = XmlQACert.IndicatorType.Failed)

            'Convert the Operating Level of the RATASummaryData to the Level Code of the Monitoring Load
            Dim loadLevel As LevelCodeType = Nothing
            ' An operating level other than Low, High or Mid leaves loadLevel at the enum's zero
            ' value, because it was assigned Nothing. That zero is then compared with the load
            ' codes as is.
            Select Case rsd.OperatingLevelCode
                Case OperatingLevelCodeType.Low
                    loadLevel = LevelCodeType.Low
                Case OperatingLevelCodeType.High
                    loadLevel = LevelCodeType.High
                Case OperatingLevelCodeType.Mid
                    loadLevel = LevelCodeType.Mid
            End Select

            ' With no MonitoringLoadData, every level counts toward the overall BAF. Otherwise
            ' only the normal level counts, plus the second normal level when it is marked Used.
            If mld Is Nothing OrElse mld.NormalLevelCode = loadLevel OrElse (mld.SecondNormalIndicator = XmlMonPlan.IndicatorType.Used AndAlso mld.SecondLevelCode = loadLevel) Then
                'Normal and 2nd Normal Level OR no Load data.

                'Keep the highest BAF of these levels
                If bAFHigh.HasValue Then
                    If rsd.BiasAdjustmentFactor_.HasValue AndAlso rsd.BiasAdjustmentFactor_.Value > bAFHigh.Value Then
                        bAFHigh = rsd.BiasAdjustmentFactor_
                    End If
                Else
                    'This is the frist instance
                    bAFHigh = rsd.BiasAdjustmentFactor_
                End If
            End If

            'All levels must meet the Relative Accuracy frequency limit
            If rsd.RelativeAccuracy_.HasValue Then
                If fRA.HasValue Then
                    ' Levels without an RA are skipped. The flag ends True only if every evaluated
                    ' level is within 7.5, inclusive.
                    fRA = fRA.Value AndAlso rsd.RelativeAccuracy_.Value <= CONST_FreqLimit_RA
                Else
                    fRA = rsd.RelativeAccuracy_.Value <= CONST_FreqLimit_RA
                End If
            End If

            'All levels must meet the alternate specification frequency limit
            Select Case msd.SystemTypeCode
                ' For NOX, NOXC and SO2, only low-emitter levels take part in the alternate
                ' frequency check. For CO2, O2, H2O and H2OM, every level with a mean difference
                ' takes part.
                Case SystemTypeCodeType.NOX
                    If rsd.MeanRATAReferenceValue_.HasValue AndAlso rsd.MeanDifference_.HasValue AndAlso rsd.MeanRATAReferenceValue_.Value <= CONST_LowEmitter_lbmmBtu Then
                        If fAPS.HasValue Then
                            fAPS = fAPS.Value AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_lbmmBtu
                        Else
                            fAPS = Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_lbmmBtu
                        End If
                    End If

                Case SystemTypeCodeType.NOXC, SystemTypeCodeType.SO2
                    If rsd.MeanRATAReferenceValue_.HasValue AndAlso rsd.MeanDifference_.HasValue AndAlso rsd.MeanRATAReferenceValue_.Value <= CONST_LowEmitter_ppm Then
                        If fAPS.HasValue Then
                            fAPS = fAPS.Value AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_ppm
                        Else
                            fAPS = Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_ppm
                        End If
                    End If

                Case SystemTypeCodeType.CO2, SystemTypeCodeType.O2
                    If rsd.MeanDifference_.HasValue Then
                        If fAPS.HasValue Then
                            fAPS = fAPS.Value AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_CO2O2
                        Else
                            fAPS = Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_CO2O2
                        End If
                    End If

                Case SystemTypeCodeType.H2O, SystemTypeCodeType.H2OM
                    If rsd.MeanDifference_.HasValue Then
                        If fAPS.HasValue Then
                            fAPS = fAPS.Value AndAlso Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_H2O
                        Else
                            fAPS = Math.Abs(rsd.MeanDifference_.Value) <= CONST_FreqLimit_APS_H2O
                        End If
                    End If

                Case SystemTypeCodeType.Flow
                    'FPS rule if the Reference value is under the low flow threshold
                    If rsd.MeanRATAReferenceValue_.HasValue AndAlso rsd.MeanDifference_.HasValue AndAlso rsd.StackArea_.HasValue Then
                        Dim refFps As Decimal = rsd.MeanRATAReferenceValue_.Value / (3600D * rsd.StackArea_.Value)
                        Dim diffFps As Decimal = rsd.MeanDifference_.Value / (3600D * rsd.StackArea_.Value)

                        ' The low-flow threshold is strict here, so a level at exactly 10 fps is
                        ' left out of the alternate frequency check.
                        If refFps < CONST_LowEmitter_fps Then
                            If fAPS.HasValue Then
                                'The value must be true for all levels in this data set
                                fAPS = fAPS.Value AndAlso (Math.Abs(diffFps) <= CONST_FreqLimit_APS_Flow)
                            Else
                                fAPS = Math.Abs(diffFps) <= CONST_FreqLimit_APS_Flow
                            End If
                        End If
                    End If
                Case SystemTypeCodeType.GAS
                Case SystemTypeCodeType.NOXE
                Case SystemTypeCodeType.NOXP
            End Select

        Next

        ' Counts every summary row, including levels that produced no RA.
        rd.NumberOfLoadLevels_ = rd.RATASummaryData.Count
        rd.RelativeAccuracy_ = RAPS

        ' A single level with neither a BAF nor a Failed indicator makes the frequency None and
        ' drops the overall BAF.
        If qualBAF Then
            'Set the RATAFrequency
            If msd.SystemTypeCode = SystemTypeCodeType.Flow AndAlso flagSingleLoadFreq Then
                ' Precedence runs: Flow with the single-load flag, then ozone season only, then
                ' the reserve designation, and only after those the measured limits.
                rd.RATAFrequencyCode = RATAFrequencyCodeType.AnnualSingleLoad
            ElseIf isOzoneSeasonOnly Then
                rd.RATAFrequencyCode = RATAFrequencyCodeType.OzoneSeasonOnlyRATA
            ElseIf msd.SystemDesignationCode = SystemDesignationCodeType.ReservePrimaryGasFlowMoni Then
                rd.RATAFrequencyCode = RATAFrequencyCodeType.Biennial
            ElseIf (fRA.HasValue AndAlso fRA.Value) OrElse (fAPS.HasValue AndAlso fAPS.Value) Then
                'The frequency limits are met
                rd.RATAFrequencyCode = RATAFrequencyCodeType.Quarterly
            ElseIf Not fRA.HasValue AndAlso Not fAPS.HasValue Then
                'No level could be evaluated - RATAFreq is None
                rd.RATAFrequencyCode = RATAFrequencyCodeType.None
            Else
                ' Reached when at least one flag was evaluated and none of the evaluated flags is
                ' True.
                rd.RATAFrequencyCode = RATAFrequencyCodeType.Annual
            End If
            rd.OverallBiasAdjustmentFactor_ = bAFHigh
        Else
            rd.RATAFrequencyCode = RATAFrequencyCodeType.None
            rd.OverallBiasAdjustmentFactor_ = Nothing
        End If

    End Sub

    Public Sub RecalulateTestSummaryForRATA(ByVal tsd As TestSummaryData)
        'Recalculate the BeginDateTime_ and EndDateTime_ for the TestSummaryData for a RATA by looking at all RATARunData
        'Also sets the TestResultCode from the BAF, APS and Run counts of all RATAData
        If tsd Is Nothing OrElse tsd.TestTypeCode <> TestTypeCodeType.RATA Then Return

        'Will get the earliest begin time and latest end time of all the RUNs which comprise this test
        Dim earlierBT As Nullable(Of DateTime) = Nothing
        Dim laterET As Nullable(Of DateTime) = Nothing
        Dim finalReturn As TestSummaryTestResultCodeType = Nothing

        'Set the assumption that the BAF rule is met
        Dim anyBAF As Boolean = True
        ' anyBAF starts True, so a test with no RATAData items ends as PerformedAll with no begin
        ' or end time.
        Dim anyFailedAPS As Boolean = False
        Dim needFix As Boolean = False
        Dim rd As RATAData = Nothing

        For Each item As Object In tsd.Items
            rd = TryCast(item, RATAData)

            If rd IsNot Nothing Then

                'Check anyBAF for each RATAData
                anyBAF = anyBAF AndAlso rd.OverallBiasAdjustmentFactor_.HasValue

                For Each rsd As RATASummaryData In rd.RATASummaryData
                    'Indicates if the APSIndicator in any RataSummaryData was set to Failed
                    anyFailedAPS = anyFailedAPS OrElse rsd.APSIndicator = XmlQACert.IndicatorType.Failed

                    Dim runCount As Integer = 0
                    Dim validRefCount As Integer = 0

                    ' A run with no time never replaces a time already found. Until one is found,
                    ' the first run's value is taken, even when it is Nothing.
                    For Each rrd As RATARunData In rsd.RATARunData
                        'Start time to earliest Run
                        If Not earlierBT.HasValue OrElse (rrd.BeginDateTime_.HasValue AndAlso rrd.BeginDateTime_.Value < earlierBT.Value) Then earlierBT = rrd.BeginDateTime_
                        'End time to latest Run
                        If Not laterET.HasValue OrElse (rrd.EndDateTime_.HasValue AndAlso rrd.EndDateTime_.Value > laterET.Value) Then laterET = rrd.EndDateTime_

                        If rrd.RunStatusCode = RunStatusCodeType.CompProduction Then runCount += 1

                        'Both of these values required to be valid for calculation
                        If rrd.RATAReferenceValue_.HasValue AndAlso rrd.CemValue_.HasValue Then validRefCount += 1
                    Next

                    'Fewer than 9 Runs, all of them used and all of them with values
                    If runCount < 9 AndAlso runCount = validRefCount AndAlso runCount = rsd.RATARunData.Count Then
                        ' needFix is set by any level with fewer than 9 runs where every run is
                        ' complete production and has both reference and CEM values. It only
                        ' chooses between the two not-all-CAN codes.
                        needFix = True
                    End If
                Next
            End If
        Next

        ' A missing overall BAF outranks a Failed APS indicator.
        If Not anyBAF Then
            If Not needFix Then
                finalReturn = TestSummaryTestResultCodeType.PerformedSomeNotAllCAN
            Else
                finalReturn = TestSummaryTestResultCodeType.PerformedNotAllCAN
            End If
        ElseIf anyFailedAPS Then
            finalReturn = TestSummaryTestResultCodeType.PerformedSomeNotAllPassed
        Else
            finalReturn = TestSummaryTestResultCodeType.PerformedAll
        End If

        'BeginDateTime_ and EndDateTime_
        tsd.BeginDateTime_ = earlierBT
        tsd.EndDateTime_ = laterET

        tsd.TestResultCode = finalReturn
    End Sub

    Public Function Get1MinuteAverageForPeriod(ByVal di As DIWrapper, ByVal pid As Integer, ByVal startTime As DateTime, ByVal endTime As DateTime) As Nullable(Of Decimal)
        'Will retrieve the value for a register within DataInterface to provide 1 minute average within a period of time
        'The input times have been adjusted for 'missing' +20 second offset jitter values

        'Verify that the register exists before calling the GetDPA
        If di Is Nothing OrElse Not di.Param_DoesExist(pid) Then
            ' A missing DIWrapper or register raises a warning and returns Nothing rather than
            ' throwing.
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0414", String.Format("Unable to find PID {0} in DataInterface and retrieve 1 minute average.", PIDFunctions.PIDToStr(pid)))
            Return Nothing
        End If

        'Get the time interval in time order
        'times start on the minute in this so take all on the end of the minute
        Dim st As DateTime
        Dim et As DateTime
        ' Reversed inputs are accepted, so st is always the earlier of the two aligned times.
        If startTime < endTime Then
            st = CalendarRoutines.CurrentIntegralTime(startTime, 60, False)
            et = CalendarRoutines.CurrentIntegralTime(endTime, 60, False)
        Else
            st = CalendarRoutines.CurrentIntegralTime(endTime, 60, False)
            et = CalendarRoutines.CurrentIntegralTime(startTime, 60, False)
        End If

        'For All data types add 1 to the count (one for the odd starting minute)
        Dim count As Integer = CInt(et.Subtract(st).TotalMinutes) + 1
        ' count includes both end minutes: aligned times of 10:00 and 10:20 give 21 one-minute
        ' points.
        Dim freqBy As New TimeInterval(1, DateInterval.Minute)

        'Using decimals to get more precision in the averages form the more precise data
        Dim vCF As DPANumericFromPID(Of TermiteDecimalMC)
        Try
            vCF = di.Param_GetDPA_TermiteDecimalMC(pid, st, count, freqBy, "")
        Catch ex As Exception
            ' Any retrieval exception becomes a warning and Nothing, so callers cannot tell a
            ' failed read from a period with no valid data.
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0415", String.Format("Error in retrieving DI values: {0}.", ex.Message))
            Return Nothing
        End Try

        Dim total As Decimal = 0D
        Dim validPtCount As Integer = 0

        ' Points without a value are left out of both the total and the count rather than averaged
        ' as zero. For example, 10, missing and 20 average to 15.
        For Each tDec As TermiteDecimalMC In vCF.Values
            'Good value
            If tDec.HasValue Then
                total += tDec.Value
                validPtCount += 1
            End If
        Next

        If validPtCount > 0 Then
            Return New Decimal?(total / validPtCount)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Unlisted system types return False. The flow codes listed here differ from those in
    ''' IsWAFRefCode and DoesRefCodeRequireFlowRATARunData, so each list is kept on its own.
    ''' </summary>
    Public Function IsRefCodeForSystem(ByVal refCode As RefMethodCodeType, ByVal sysCode As SystemTypeCodeEnum) As Boolean
        'Encapsulates the test to see if the ref method code is in scope for a System being evaluated.
        'Returns TRUE if the reference method applies to the given system type.

        Select Case sysCode
            Case SystemTypeCodeEnum.NOx
                Select Case refCode
                    Case RefMethodCodeType.Item203A,
                         RefMethodCodeType.Item203B,
                         RefMethodCodeType.Item2019,
                         RefMethodCodeType.Item73A,
                         RefMethodCodeType.Item73B,
                         RefMethodCodeType.Item719,
                         RefMethodCodeType.Item7A3A,
                         RefMethodCodeType.Item7A3B,
                         RefMethodCodeType.Item7A19,
                         RefMethodCodeType.Item7C3A,
                         RefMethodCodeType.Item7C3B,
                         RefMethodCodeType.Item7C19,
                         RefMethodCodeType.Item7D3A,
                         RefMethodCodeType.Item7D3B,
                         RefMethodCodeType.Item7D19,
                         RefMethodCodeType.Item7E3A,
                         RefMethodCodeType.Item7E3B,
                         RefMethodCodeType.Item7E19
                        Return True
                    Case Else
                        Return False
                End Select
            Case SystemTypeCodeEnum.NOxC
                Select Case refCode
                    Case RefMethodCodeType.Item20,
                         RefMethodCodeType.Item7,
                         RefMethodCodeType.Item7A,
                         RefMethodCodeType.Item7C,
                         RefMethodCodeType.Item7D,
                         RefMethodCodeType.Item7E
                        Return True
                    Case Else
                        Return False
                End Select
            Case SystemTypeCodeEnum.CO2_O2
                Select Case refCode
                    Case RefMethodCodeType.Item3,
                         RefMethodCodeType.Item3A,
                         RefMethodCodeType.Item3B
                        Return True
                    Case Else
                        Return False
                End Select
            Case SystemTypeCodeEnum.SO2
                Select Case refCode
                    Case RefMethodCodeType.Item6,
                         RefMethodCodeType.Item6A,
                         RefMethodCodeType.Item6C
                        Return True
                    Case Else
                        Return False
                End Select
            Case SystemTypeCodeEnum.Flow
                Select Case refCode
                    Case RefMethodCodeType.Item2,
                         RefMethodCodeType.Item2F,
                         RefMethodCodeType.Item2FH,
                         RefMethodCodeType.Item2FJ,
                         RefMethodCodeType.Item2G,
                         RefMethodCodeType.Item2GH,
                         RefMethodCodeType.Item2H,
                         RefMethodCodeType.ItemM2H,
                         RefMethodCodeType.ItemD2H
                        Return True
                    Case Else
                        Return False
                End Select
            Case SystemTypeCodeEnum.H2O_H2OM
                Select Case refCode
                    Case RefMethodCodeType.Item4
                        Return True
                    Case Else
                        Return False
                End Select
        End Select

        Return False
    End Function

    Public Function IsWAFRefCode(ByVal refCode As RefMethodCodeType) As Boolean
        'Encapsulates the test to see if the ref method code uses a wall effects adjustment
        Select Case refCode
            Case RefMethodCodeType.Item2FH,
                 RefMethodCodeType.Item2FJ,
                 RefMethodCodeType.Item2GH,
                 RefMethodCodeType.Item2GJ,
                 RefMethodCodeType.Item2H,
                 RefMethodCodeType.ItemM2H,
                 RefMethodCodeType.ItemD2H

                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function DoesRefCodeRequireFlowRATARunData(ByVal refCode As RefMethodCodeType) As Boolean
        'Encapsulates the test to see if the data requires to know if the RATA Refernce Method is a flow
        '   determination.  This allows us the ability to implie if a value should also appear on the
        '   FlowRATARunData (and therefore the RATATraverseData) so that the AverageStackFlowRate_ 
        '   value can be computed and applied to the RATA_Flow report form
        Select Case refCode
            Case RefMethodCodeType.Item2F,
                 RefMethodCodeType.Item2FH,
                 RefMethodCodeType.Item2FJ,
                 RefMethodCodeType.Item2G,
                 RefMethodCodeType.Item2GH,
                 RefMethodCodeType.Item2GJ,
                 RefMethodCodeType.Item2H,
                 RefMethodCodeType.ItemD2H

                Return True
            Case Else
                Return False
        End Select
    End Function


#End Region 'Public Functions & Subs

End Module
End Namespace
