' Builds, for one substitution rule, two parallel jagged result arrays: the substituted value and
' its substitution tag, indexed first by group and then by load bin. The inputs are lookback lists
' already collected per group and bin (_dblaDataToAverage, with entry counts in
' _intaDataToAvgCount), a reference hour-before/after value with its tag (_mdHourBeforeAfterAvg),
' and the availability, block size and flag value passed in. _intSubRule picks the group layout
' and the statistic: SO2, Hg and O2 rules fill a single slot per group, while NOx and fuel rules
' fill one slot per load bin, 0 to _intMaxBinLoad. Availability and block size then choose between
' a percentile, an average, the highest or lowest lookback value, the before/after value, or the
' flag value. The lists must be filled and sorted ascending before the call, because the code
' reads the last entry as the highest and the first as the lowest.
Option Strict On
Imports Lantarel.Breeze.DataSubst.CDSDefs
Imports Lantarel.Breeze.DataSubst.OutlierReference


Partial Public Class CDSSubtitutionSummary
#Region " Private Variables "

#End Region

#Region " Private Methods "
    '--------------------------------------------------------------------------------
    ' Name: SetSubstitutionArray
    ' Whn      Rel   What
    ' 12/03/05 5.0   Treat the Standard Hg like the SO2 sources by first attempting
    '                a 90% or a 95% value and using a Look Back Max value.
    Private Sub SetSubstitutionArray(Optional ByVal dblAvailability As Double = 0, Optional ByVal intBlockSize As Integer = 25, Optional ByVal dblFuelSpecMax As Double = 9999)
        ' d indexes load bins, e indexes groups and i indexes a lookback list; in the NOx bin fill
        ' near the end, i also carries a substitution tag as an integer.
        Dim d, e, i As Integer
        Dim intGroupMax As Integer
        ' Holds the candidate value for the current slot, which is a running total only where a
        ' bin average is built; elsewhere it is a single chosen value.
        Dim dblSum As Double
        ' Flag value written wherever no lookback data exists or availability is below the lowest
        ' tier.
        Dim dblMaxValue As Double = dblFuelSpecMax
        ' Tag paired with dblSum, so the value and the reason written to a slot always come from
        ' the same choice.
        Dim enuTag As CDSReplaceTags

        ' Rules not listed in any Case below leave both result arrays exactly as they were before
        ' the call.
        Select Case _intSubRule
            Case CDSSubstitutionRules.StandardSO2, CDSSubstitutionRules.CoFireSO2, CDSSubstitutionRules.NonCoFireSO2, CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneNonOzoneSO2, CDSSubstitutionRules.StandardHg
                ' Group layout: StandardSO2, OzoneOnlySO2 and StandardHg get one group,
                ' OzoneNonOzoneSO2 gets two, and the fuel-based rules size from
                ' _intDefinedFuelCount; every group has a single slot, index 0, because these
                ' rules are not split by load bin.
                Select Case _intSubRule
                    Case CDSSubstitutionRules.StandardSO2, CDSSubstitutionRules.OzoneOnlySO2
                        intGroupMax = 0
                        ' ReDim without Preserve drops whatever the previous call stored, so each
                        ' call rebuilds the results from scratch.
                        ReDim _dblaSubstitutedValues(0)
                        _dblaSubstitutedValues(0) = New Double(0) {}
                        ReDim _intaSubstitutedMODs(0)
                        _intaSubstitutedMODs(0) = New CDSReplaceTags(0) {}
                    Case CDSSubstitutionRules.OzoneNonOzoneSO2
                        intGroupMax = 1
                        ReDim _dblaSubstitutedValues(1)
                        _dblaSubstitutedValues(0) = New Double(0) {}
                        _dblaSubstitutedValues(1) = New Double(0) {}
                        ReDim _intaSubstitutedMODs(1)
                        _intaSubstitutedMODs(0) = New CDSReplaceTags(0) {}
                        _intaSubstitutedMODs(1) = New CDSReplaceTags(0) {}
                    Case CDSSubstitutionRules.CoFireSO2
                        ' CoFire gets one group more than the defined fuel count, e.g. 3 fuels
                        ' gives intGroupMax 3 and groups 0 to 3; the lookback arrays must have at
                        ' least as many groups or the loop below indexes past them.
                        intGroupMax = _intDefinedFuelCount
                        ReDim _dblaSubstitutedValues(intGroupMax)
                        ReDim _intaSubstitutedMODs(intGroupMax)
                        For e = 0 To intGroupMax
                            _dblaSubstitutedValues(e) = New Double(0) {}
                            _intaSubstitutedMODs(e) = New CDSReplaceTags(0) {}
                        Next
                    Case CDSSubstitutionRules.NonCoFireSO2
                        ' NonCoFire gets one group per defined fuel, e.g. 3 fuels gives groups 0
                        ' to 2; with zero fuels intGroupMax is -1, ReDim creates empty arrays and
                        ' the loops below do not run.
                        intGroupMax = _intDefinedFuelCount - 1
                        ReDim _dblaSubstitutedValues(intGroupMax)
                        ReDim _intaSubstitutedMODs(intGroupMax)
                        For e = 0 To intGroupMax
                            _dblaSubstitutedValues(e) = New Double(0) {}
                            _intaSubstitutedMODs(e) = New CDSReplaceTags(0) {}
                        Next
                    Case CDSSubstitutionRules.StandardHg
                        intGroupMax = 0
                        ReDim _dblaSubstitutedValues(0)
                        _dblaSubstitutedValues(0) = New Double(0) {}
                        ReDim _intaSubstitutedMODs(0)
                        _intaSubstitutedMODs(0) = New CDSReplaceTags(0) {}
                End Select
                ' Tier thresholds for availability; StandardHg uses 90/80/70 instead of 95/90/80,
                ' so availability 85 lands in the highest-hour tier for SO2 but in the 95th
                ' percentile tier for Hg.
                Dim dblUpper As Double = 95
                Dim dblLower As Double = 90
                Dim dblAbs As Double = 80
                If _intSubRule = CDSSubstitutionRules.StandardHg Then
                    dblUpper = 90
                    dblLower = 80
                    dblAbs = 70
                End If

                ' Each group is handled on its own, and each group's result depends only on that
                ' group's lookback list and the shared before/after value.
                For e = 0 To intGroupMax
                    If dblAvailability >= dblUpper Then
                        'The substitution value is the 90th percentile hour or the highest hour in the hour before and after.

                        If intBlockSize <= 24 Then
                            ' In the top tier with a block of 24 or fewer, the before/after value
                            ' and its tag are copied straight through and the lookback list is not
                            ' consulted.
                            _dblaSubstitutedValues(e)(0) = CDbl(_mdHourBeforeAfterAvg.Value)
                            _intaSubstitutedMODs(e)(0) = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                        Else
                            ' An empty lookback list falls back on the before/after value and tag,
                            ' so the comparison below then always keeps that same pair.
                            If _intaDataToAvgCount(e)(0) = 0 Then
                                dblSum = CDbl(_mdHourBeforeAfterAvg.Value)
                                enuTag = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                            Else
                                ' Index of the 90th percentile in the ascending list, e.g. count
                                ' 20 gives Ceiling(18) - 1 = 17, the eighteenth value, and count 7
                                ' gives Ceiling(6.3) - 1 = 6, the last value; any count of 1 or
                                ' more keeps i between 0 and count - 1.
                                i = CInt(Math.Ceiling(0.9 * _intaDataToAvgCount(e)(0)) - 1)
                                dblSum = _dblaDataToAverage(e)(0)(i)
                                enuTag = CDSReplaceTags.LookBack90th
                            End If

                            ' Keeps the larger of the lookback value and the before/after value,
                            ' and on a tie the before/after pair wins; when the before/after tag
                            ' equals Reale, the lookback value is used even if it is smaller.
                            If dblSum > CDbl(_mdHourBeforeAfterAvg.Value) OrElse _mdHourBeforeAfterAvg.Tag = DPCInterface.OpTagValues.Reale Then
                                _dblaSubstitutedValues(e)(0) = dblSum
                                _intaSubstitutedMODs(e)(0) = enuTag
                            Else
                                _dblaSubstitutedValues(e)(0) = CDbl(_mdHourBeforeAfterAvg.Value)
                                _intaSubstitutedMODs(e)(0) = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                            End If
                        End If

                    ElseIf dblAvailability >= dblLower Then
                        'The substitution value is the 95th percentile hour or the highest hour in the hour before and after.
                        If intBlockSize <= 8 Then
                            ' In the middle tier the direct copy applies only to blocks of 8 or
                            ' fewer, so blocks of 9 to 24 already use the lookback percentile
                            ' here.
                            _dblaSubstitutedValues(e)(0) = CDbl(_mdHourBeforeAfterAvg.Value)
                            _intaSubstitutedMODs(e)(0) = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                        Else
                            If _intaDataToAvgCount(e)(0) = 0 Then
                                dblSum = CDbl(_mdHourBeforeAfterAvg.Value)
                                enuTag = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                            Else
                                ' 95th percentile index, e.g. count 20 gives Ceiling(19) - 1 = 18,
                                ' and count 10 gives Ceiling(9.5) - 1 = 9, the last value.
                                i = CInt(Math.Ceiling(0.95 * _intaDataToAvgCount(e)(0)) - 1)
                                dblSum = _dblaDataToAverage(e)(0)(i)
                                enuTag = CDSReplaceTags.LookBack95th
                            End If

                            If dblSum > CDbl(_mdHourBeforeAfterAvg.Value) OrElse _mdHourBeforeAfterAvg.Tag = DPCInterface.OpTagValues.Reale Then
                                _dblaSubstitutedValues(e)(0) = dblSum
                                _intaSubstitutedMODs(e)(0) = enuTag
                            Else
                                _dblaSubstitutedValues(e)(0) = CDbl(_mdHourBeforeAfterAvg.Value)
                                _intaSubstitutedMODs(e)(0) = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                            End If
                        End If


                    ElseIf dblAvailability >= dblAbs Then
                        'The substitution value is the highest hour and the substitution reason is the look back maximum.
                        If _intaDataToAvgCount(e)(0) = 0 Then
                            ' In this tier there is no before/after fallback, so a group with no
                            ' lookback data gets the flag value directly.
                            dblSum = dblMaxValue
                            enuTag = CDSReplaceTags.MaxValue
                        Else
                            ' The last entry is taken as the highest hour, which holds only if the
                            ' list is sorted ascending.
                            i = _intaDataToAvgCount(e)(0) - 1
                            dblSum = _dblaDataToAverage(e)(0)(i)
                            enuTag = CDSReplaceTags.LookBackMax
                        End If
                        _dblaSubstitutedValues(e)(0) = dblSum
                        _intaSubstitutedMODs(e)(0) = enuTag

                    Else
                        'The substitution value is the max value (flag) and the substitution reason is the flagged value.
                        _dblaSubstitutedValues(e)(0) = dblMaxValue
                        ' Below the lowest tier every group gets the flag value, even when
                        ' lookback data exists.
                        _intaSubstitutedMODs(e)(0) = CDSReplaceTags.MaxValue
                    End If
                Next

            ' O2 rules use the same group layout as SO2 but fixed 95/90/80 thresholds, and they
            ' pick from the low end of each list, keeping the smaller candidate in each
            ' comparison.
            Case CDSSubstitutionRules.StandardO2, CDSSubstitutionRules.COFireO2, CDSSubstitutionRules.NonCoFireO2, CDSSubstitutionRules.OzoneOnlyO2, CDSSubstitutionRules.OzoneNonOzoneO2

                Select Case _intSubRule
                    Case CDSSubstitutionRules.StandardO2, CDSSubstitutionRules.OzoneOnlyO2
                        intGroupMax = 0
                        ReDim _dblaSubstitutedValues(0)
                        _dblaSubstitutedValues(0) = New Double(0) {}
                        ReDim _intaSubstitutedMODs(0)
                        _intaSubstitutedMODs(0) = New CDSReplaceTags(0) {}
                    Case CDSSubstitutionRules.OzoneNonOzoneO2
                        intGroupMax = 1
                        ReDim _dblaSubstitutedValues(1)
                        _dblaSubstitutedValues(0) = New Double(0) {}
                        _dblaSubstitutedValues(1) = New Double(0) {}
                        ReDim _intaSubstitutedMODs(1)
                        _intaSubstitutedMODs(0) = New CDSReplaceTags(0) {}
                        _intaSubstitutedMODs(1) = New CDSReplaceTags(0) {}
                    Case CDSSubstitutionRules.COFireO2
                        ' As with CoFireSO2, this gives _intDefinedFuelCount + 1 groups.
                        intGroupMax = _intDefinedFuelCount
                        ReDim _dblaSubstitutedValues(intGroupMax)
                        ReDim _intaSubstitutedMODs(intGroupMax)
                        For e = 0 To intGroupMax
                            _dblaSubstitutedValues(e) = New Double(0) {}
                            _intaSubstitutedMODs(e) = New CDSReplaceTags(0) {}
                        Next
                    Case CDSSubstitutionRules.NonCoFireO2
                        intGroupMax = _intDefinedFuelCount - 1
                        ReDim _dblaSubstitutedValues(intGroupMax)
                        ReDim _intaSubstitutedMODs(intGroupMax)
                        For e = 0 To intGroupMax
                            _dblaSubstitutedValues(e) = New Double(0) {}
                            _intaSubstitutedMODs(e) = New CDSReplaceTags(0) {}
                        Next
                End Select

                ' Same tier structure as the SO2 loop, but percentile indexes count up from the
                ' lowest value.
                For e = 0 To intGroupMax
                    dblMaxValue = dblFuelSpecMax 'Initialize the O2 Flag to the O2Flag

                    If dblAvailability >= 95 Then
                        'The substitution value is the lowest 10th percentile hour or the hour before (appropriate for O2 subst) and after if it exists.
                        If intBlockSize <= 24 Then
                            _dblaSubstitutedValues(e)(0) = CDbl(_mdHourBeforeAfterAvg.Value)
                            _intaSubstitutedMODs(e)(0) = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                        Else
                            If _intaDataToAvgCount(e)(0) = 0 Then
                                dblSum = CDbl(_mdHourBeforeAfterAvg.Value)
                                enuTag = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                            Else
                                ' 10th percentile from the bottom, e.g. count 20 gives Ceiling(2)
                                ' - 1 = 1, the second lowest, and count 5 gives Ceiling(0.5) - 1 =
                                ' 0, the lowest; the tag used is still LookBack90th.
                                i = CInt(Math.Ceiling(0.1 * _intaDataToAvgCount(e)(0)) - 1)
                                dblSum = _dblaDataToAverage(e)(0)(i)
                                enuTag = CDSReplaceTags.LookBack90th
                            End If

                            ' Mirror of the SO2 comparison: the smaller of the two values wins,
                            ' with a tie going to the before/after pair, and a Reale before/after
                            ' tag forces the lookback value.
                            If dblSum < CDbl(_mdHourBeforeAfterAvg.Value) OrElse _mdHourBeforeAfterAvg.Tag = DPCInterface.OpTagValues.Reale Then
                                _dblaSubstitutedValues(e)(0) = dblSum
                                _intaSubstitutedMODs(e)(0) = enuTag
                            Else
                                _dblaSubstitutedValues(e)(0) = CDbl(_mdHourBeforeAfterAvg.Value)
                                _intaSubstitutedMODs(e)(0) = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                            End If
                        End If

                    ElseIf dblAvailability >= 90 Then
                        'The substitution value is the lowest 5th percentile hour or the hour before and after.
                        If intBlockSize <= 8 Then
                            _dblaSubstitutedValues(e)(0) = CDbl(_mdHourBeforeAfterAvg.Value)
                            _intaSubstitutedMODs(e)(0) = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                        Else
                            If _intaDataToAvgCount(e)(0) = 0 Then
                                dblSum = CDbl(_mdHourBeforeAfterAvg.Value)
                                enuTag = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                            Else
                                ' 5th percentile from the bottom, e.g. count 20 gives Ceiling(1) -
                                ' 1 = 0, and count 40 gives Ceiling(2) - 1 = 1.
                                i = CInt(Math.Ceiling(0.05 * _intaDataToAvgCount(e)(0)) - 1)
                                dblSum = _dblaDataToAverage(e)(0)(i)
                                enuTag = CDSReplaceTags.LookBack95th
                            End If

                            If dblSum < CDbl(_mdHourBeforeAfterAvg.Value) OrElse _mdHourBeforeAfterAvg.Tag = DPCInterface.OpTagValues.Reale Then
                                _dblaSubstitutedValues(e)(0) = dblSum
                                _intaSubstitutedMODs(e)(0) = enuTag
                            Else
                                _dblaSubstitutedValues(e)(0) = CDbl(_mdHourBeforeAfterAvg.Value)
                                _intaSubstitutedMODs(e)(0) = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                            End If
                        End If

                    ElseIf dblAvailability >= 80 Then
                        'The substitution value is the lowest hour.
                        If _intaDataToAvgCount(e)(0) = 0 Then
                            dblSum = dblMaxValue
                            enuTag = CDSReplaceTags.MaxValue
                        Else
                            ' Index 0 is the lowest entry of the ascending list, yet the tag
                            ' written is LookBackMax.
                            i = 0
                            dblSum = _dblaDataToAverage(e)(0)(i)
                            enuTag = CDSReplaceTags.LookBackMax
                        End If
                        _dblaSubstitutedValues(e)(0) = dblSum
                        _intaSubstitutedMODs(e)(0) = enuTag

                    Else
                        'The substitution value is the max O2 flagged value and the substitution reason is the flagged value.
                        _dblaSubstitutedValues(e)(0) = dblMaxValue
                        _intaSubstitutedMODs(e)(0) = CDSReplaceTags.MaxValue

                    End If
                Next

            ' NOx rules are binned by load: every group gets _intMaxBinLoad + 1 slots, and each
            ' bin is filled from its own lookback list.
            Case CDSSubstitutionRules.StandardNOx, CDSSubstitutionRules.CoFireNOx, CDSSubstitutionRules.NonCoFireNOx, CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OzoneNonOzoneNOx, CDSSubstitutionRules.OpBinNOx, CDSSubstitutionRules.NonOpBinNOx

                Select Case _intSubRule
                    ' Standard, OzoneOnly, OpBin and NonOpBin NOx all use a single group; the
                    ' OpBin and NonOpBin rules differ only in the later steps.
                    Case CDSSubstitutionRules.StandardNOx, CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OpBinNOx, CDSSubstitutionRules.NonOpBinNOx
                        intGroupMax = 0
                        ReDim _dblaSubstitutedValues(0)
                        _dblaSubstitutedValues(0) = New Double(_intMaxBinLoad) {}
                        ReDim _intaSubstitutedMODs(0)
                        _intaSubstitutedMODs(0) = New CDSReplaceTags(_intMaxBinLoad) {}
                    Case CDSSubstitutionRules.OzoneNonOzoneNOx
                        intGroupMax = 1
                        ReDim _dblaSubstitutedValues(1)
                        _dblaSubstitutedValues(0) = New Double(_intMaxBinLoad) {}
                        _dblaSubstitutedValues(1) = New Double(_intMaxBinLoad) {}
                        ReDim _intaSubstitutedMODs(1)
                        _intaSubstitutedMODs(0) = New CDSReplaceTags(_intMaxBinLoad) {}
                        _intaSubstitutedMODs(1) = New CDSReplaceTags(_intMaxBinLoad) {}
                    Case CDSSubstitutionRules.CoFireNOx
                        intGroupMax = _intDefinedFuelCount
                        ReDim _dblaSubstitutedValues(intGroupMax)
                        ReDim _intaSubstitutedMODs(intGroupMax)
                        For e = 0 To intGroupMax
                            _dblaSubstitutedValues(e) = New Double(_intMaxBinLoad) {}
                            _intaSubstitutedMODs(e) = New CDSReplaceTags(_intMaxBinLoad) {}
                        Next
                    Case CDSSubstitutionRules.NonCoFireNOx
                        intGroupMax = _intDefinedFuelCount - 1
                        ReDim _dblaSubstitutedValues(intGroupMax)
                        ReDim _intaSubstitutedMODs(intGroupMax)
                        For e = 0 To intGroupMax
                            _dblaSubstitutedValues(e) = New Double(_intMaxBinLoad) {}
                            _intaSubstitutedMODs(e) = New CDSReplaceTags(_intMaxBinLoad) {}
                        Next
                End Select

                ' The tiers are worked out separately for every bin of every group; empty bins are
                ' then handled further by the pass after this loop.
                For e = 0 To intGroupMax
                    If dblAvailability >= 95 Then
                        'The substitution value is the average of all hours within the bin if there is at least one datapoint. Otherwise use the 90th percentile hour or the highest hour before and after.
                        If intBlockSize <= 24 Then
                            ' For short blocks each bin takes the plain average of its lookback
                            ' hours, with no comparison to the before/after value.
                            For d = 0 To _intMaxBinLoad
                                dblSum = 0
                                ' With a count of 0 this loop runs zero times, and the check below
                                ' keeps the division from running on an empty bin.
                                For i = 0 To _intaDataToAvgCount(e)(d) - 1
                                    dblSum = dblSum + _dblaDataToAverage(e)(d)(i)
                                Next i
                                If _intaDataToAvgCount(e)(d) > 0 Then
                                    ' E.g. a bin holding 10, 20 and 30 gives 60 / 3 = 20, tagged
                                    ' LookBackAvg.
                                    _dblaSubstitutedValues(e)(d) = dblSum / _intaDataToAvgCount(e)(d)
                                    _intaSubstitutedMODs(e)(d) = CDSReplaceTags.LookBackAvg
                                Else
                                    _dblaSubstitutedValues(e)(d) = dblMaxValue
                                    _intaSubstitutedMODs(e)(d) = CDSReplaceTags.MaxValue
                                End If
                            Next d

                        Else 'intBlockSize > 24
                            For d = 0 To _intMaxBinLoad
                                ' i is computed before the count check and is -1 for an empty bin,
                                ' but it is only used when the count is above 0.
                                i = CInt(Math.Ceiling(0.9 * _intaDataToAvgCount(e)(d)) - 1)
                                If _intaDataToAvgCount(e)(d) > 0 Then
                                    dblSum = _dblaDataToAverage(e)(d)(i)
                                    enuTag = CDSReplaceTags.LookBack90th
                                Else
                                    'No hours in the bin, so the substitution value is the constant flag value and the substitution reason is the flagged value.
                                    dblSum = dblMaxValue
                                    enuTag = CDSReplaceTags.MaxValue
                                End If
                                ' OpBinNOx keeps the bin's own percentile or flag value; other
                                ' rules compare it with the before/after value, so even an empty
                                ' bin's flag value can be replaced when the before/after value is
                                ' at least as large.
                                If _intSubRule <> CDSSubstitutionRules.OpBinNOx Then
                                    If dblSum > CDbl(_mdHourBeforeAfterAvg.Value) OrElse _mdHourBeforeAfterAvg.Tag = DPCInterface.OpTagValues.Reale Then
                                        _dblaSubstitutedValues(e)(d) = dblSum
                                        _intaSubstitutedMODs(e)(d) = enuTag
                                    Else
                                        _dblaSubstitutedValues(e)(d) = CDbl(_mdHourBeforeAfterAvg.Value)
                                        _intaSubstitutedMODs(e)(d) = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                                    End If
                                Else
                                    _dblaSubstitutedValues(e)(d) = dblSum
                                    _intaSubstitutedMODs(e)(d) = enuTag
                                End If
                            Next d
                        End If

                    ElseIf dblAvailability >= 90 Then
                        'The substitution value is the average of all hours within the bin if there is at least one datapoint. Otherwise use the 95th percentile hour or the highest hour before and after.
                        If intBlockSize <= 8 Then
                            For d = 0 To _intMaxBinLoad
                                dblSum = 0
                                For i = 0 To _intaDataToAvgCount(e)(d) - 1
                                    dblSum = dblSum + _dblaDataToAverage(e)(d)(i)
                                Next i
                                If _intaDataToAvgCount(e)(d) > 0 Then
                                    _dblaSubstitutedValues(e)(d) = dblSum / _intaDataToAvgCount(e)(d)
                                    _intaSubstitutedMODs(e)(d) = CDSReplaceTags.LookBackAvg
                                Else
                                    _dblaSubstitutedValues(e)(d) = dblMaxValue
                                    _intaSubstitutedMODs(e)(d) = CDSReplaceTags.MaxValue
                                End If
                            Next d

                        Else ' intBlockSize > 8
                            For d = 0 To _intMaxBinLoad
                                ' Same 95th percentile index as the SO2 case, but computed per
                                ' bin, e.g. count 10 gives index 9.
                                i = CInt(Math.Ceiling(0.95 * _intaDataToAvgCount(e)(d)) - 1)
                                If _intaDataToAvgCount(e)(d) > 0 Then
                                    dblSum = _dblaDataToAverage(e)(d)(i)
                                    enuTag = CDSReplaceTags.LookBack95th
                                Else
                                    dblSum = dblMaxValue
                                    enuTag = CDSReplaceTags.MaxValue
                                End If
                                ' The same OpBinNOx exception as in the top tier applies here.
                                If _intSubRule <> CDSSubstitutionRules.OpBinNOx Then
                                    If dblSum > CDbl(_mdHourBeforeAfterAvg.Value) OrElse _mdHourBeforeAfterAvg.Tag = DPCInterface.OpTagValues.Reale Then
                                        _dblaSubstitutedValues(e)(d) = dblSum
                                        _intaSubstitutedMODs(e)(d) = enuTag
                                    Else
                                        _dblaSubstitutedValues(e)(d) = CDbl(_mdHourBeforeAfterAvg.Value)
                                        _intaSubstitutedMODs(e)(d) = CType(_mdHourBeforeAfterAvg.Tag, CDSReplaceTags)
                                    End If
                                Else
                                    _dblaSubstitutedValues(e)(d) = dblSum
                                    _intaSubstitutedMODs(e)(d) = enuTag
                                End If
                            Next d
                        End If

                    ElseIf dblAvailability >= 80 Then
                        'The substitution value is the highest hour for each bin with an hour.  If there are no data in the bin, then the value is the NOx max value (flag).
                        For d = 0 To _intMaxBinLoad
                            ' Highest hour per bin, or the flag value when the bin has no hours.
                            If _intaDataToAvgCount(e)(d) > 0 Then
                                i = _intaDataToAvgCount(e)(d) - 1
                                dblSum = _dblaDataToAverage(e)(d)(i)
                                enuTag = CDSReplaceTags.LookBackMax
                            Else
                                dblSum = dblMaxValue
                                enuTag = CDSReplaceTags.MaxValue
                            End If
                            _dblaSubstitutedValues(e)(d) = dblSum
                            _intaSubstitutedMODs(e)(d) = enuTag
                        Next d

                    Else
                        'The substitution reason is the flagged value and the substitution value is the constant flag value.
                        For d = 0 To _intMaxBinLoad
                            ' Below 80 percent availability, every bin of every group gets the
                            ' flag value.
                            _dblaSubstitutedValues(e)(d) = dblMaxValue
                            _intaSubstitutedMODs(e)(d) = CDSReplaceTags.MaxValue
                        Next d
                    End If
                Next

                ' Second pass over empty bins, which runs after all tiers are done so that it can
                ' override their results.
                Select Case _intSubRule
                    Case CDSSubstitutionRules.NonOpBinNOx
                        For e = 0 To intGroupMax
                            For d = 0 To _intMaxBinLoad
                                ' For NonOpBinNOx, empty bins always end as the flag value, which
                                ' undoes any before/after value the top two tiers may have written
                                ' into them.
                                If _intaDataToAvgCount(e)(d) = 0 Then
                                    _dblaSubstitutedValues(e)(d) = dblMaxValue
                                    _intaSubstitutedMODs(e)(d) = CDSReplaceTags.MaxValue
                                End If
                            Next d
                        Next e

                    ' This branch covers every other NOx rule, OpBinNOx included.
                    Case Else
                        ' Bins without data take the value of the next higher bin with data.
                        If dblAvailability >= 80 Then
                            For e = 0 To intGroupMax
                                ' Seeds the carried value from the top bin: its highest lookback
                                ' hour tagged LookBack10th, or the flag value with MaxValue when
                                ' the top bin is empty; the top bin's own slot is not rewritten.
                                If _intaDataToAvgCount(e)(_intMaxBinLoad) > 0 Then
                                    dblSum = _dblaDataToAverage(e)(_intMaxBinLoad)(_intaDataToAvgCount(e)(_intMaxBinLoad) - 1)
                                    i = CDSReplaceTags.LookBack10th
                                    ' The before/after value replaces the seed only if it is
                                    ' larger, its tag is neither Reale nor Partial, and a tier and
                                    ' block condition below holds.
                                    If dblSum < CDbl(_mdHourBeforeAfterAvg.Value) AndAlso _mdHourBeforeAfterAvg.Tag <> DPCInterface.OpTagValues.Reale AndAlso _mdHourBeforeAfterAvg.Tag <> DPCInterface.OpTagValues.Partial Then
                                        ' The ElseIf also matches availability of 95 or more with
                                        ' a block of 9 to 24, not only the 90 to 95 tier.
                                        If dblAvailability >= 95 AndAlso intBlockSize > 24 Then
                                            dblSum = CDbl(_mdHourBeforeAfterAvg.Value)
                                            i = _mdHourBeforeAfterAvg.Tag
                                        ElseIf dblAvailability >= 90 AndAlso intBlockSize > 8 Then
                                            dblSum = CDbl(_mdHourBeforeAfterAvg.Value)
                                            i = _mdHourBeforeAfterAvg.Tag
                                        End If
                                    End If
                                Else
                                    dblSum = dblMaxValue
                                    i = CDSReplaceTags.MaxValue
                                End If
                                ' Walks down from the second-highest bin: bins with data keep
                                ' their slots and only update the carried value, using their raw
                                ' highest hour rather than their substituted value; empty bins
                                ' copy the carried value and tag. E.g. bins 0 to 3 with data only
                                ' in bin 1 (highest 40): bin 2 gets the flag value and bin 0 gets
                                ' 40, tagged LookBack10th.
                                For d = _intMaxBinLoad - 1 To 0 Step -1
                                    If _intaDataToAvgCount(e)(d) > 0 Then
                                        dblSum = _dblaDataToAverage(e)(d)(_intaDataToAvgCount(e)(d) - 1)
                                        i = CDSReplaceTags.LookBack10th
                                        If dblSum < CDbl(_mdHourBeforeAfterAvg.Value) AndAlso _mdHourBeforeAfterAvg.Tag <> DPCInterface.OpTagValues.Reale AndAlso _mdHourBeforeAfterAvg.Tag <> DPCInterface.OpTagValues.Partial Then
                                            If dblAvailability >= 95 AndAlso intBlockSize > 24 Then
                                                dblSum = CDbl(_mdHourBeforeAfterAvg.Value)
                                                i = _mdHourBeforeAfterAvg.Tag
                                            ElseIf dblAvailability >= 90 AndAlso intBlockSize > 8 Then
                                                dblSum = CDbl(_mdHourBeforeAfterAvg.Value)
                                                i = _mdHourBeforeAfterAvg.Tag
                                            End If
                                        End If
                                    Else
                                        _dblaSubstitutedValues(e)(d) = dblSum
                                        ' i holds the tag as an integer, so it is cast back to
                                        ' CDSReplaceTags when stored.
                                        _intaSubstitutedMODs(e)(d) = CType(i, CDSReplaceTags)
                                    End If
                                Next d
                            Next e
                        End If
                End Select

            Case CDSSubstitutionRules.StandardFuel, CDSSubstitutionRules.OzoneOnlyFuel, CDSSubstitutionRules.OpBinFuel, CDSSubstitutionRules.NonOpBinFuel
                ' Fuel rules always use two groups, NOx in group 0 and SO2 or Hg in group 1, and
                ' they ignore availability and block size.
                ReDim _dblaSubstitutedValues(1)
                _dblaSubstitutedValues(0) = New Double(_intMaxBinLoad) {}
                _dblaSubstitutedValues(1) = New Double(_intMaxBinLoad) {}
                ReDim _intaSubstitutedMODs(1)
                _intaSubstitutedMODs(0) = New CDSReplaceTags(_intMaxBinLoad) {}
                _intaSubstitutedMODs(1) = New CDSReplaceTags(_intMaxBinLoad) {}

                'Now, do NOx setup for all situations.
                For d = 0 To _intMaxBinLoad 'This is the setup for all rules
                    ' Group 0 takes the average of each bin, or dblFuelSpecMax with MaxValue when
                    ' the bin is empty.
                    dblSum = 0
                    For i = 0 To _intaDataToAvgCount(0)(d) - 1
                        dblSum = dblSum + _dblaDataToAverage(0)(d)(i)
                    Next i
                    If _intaDataToAvgCount(0)(d) > 0 Then
                        _dblaSubstitutedValues(0)(d) = dblSum / _intaDataToAvgCount(0)(d)
                        _intaSubstitutedMODs(0)(d) = CDSReplaceTags.LookBackAvg
                    Else
                        _dblaSubstitutedValues(0)(d) = dblFuelSpecMax
                        _intaSubstitutedMODs(0)(d) = CDSReplaceTags.MaxValue
                    End If
                Next d

                'Now do the FuelSpec NOx Substitution for StandardFuel and OzoneOnlyFuel
                ' Spec Out NOx Substitution; bins without NOx take the value and substitution reason of the next higher bin with NOx.
                Select Case _intSubRule
                    ' Only StandardFuel and OzoneOnlyFuel fill empty bins from above; OpBinFuel
                    ' and NonOpBinFuel keep the flag value in empty bins.
                    Case CDSSubstitutionRules.StandardFuel, CDSSubstitutionRules.OzoneOnlyFuel
                        ' The seed is the top bin's substituted average and tag, or the flag value
                        ' when the top bin is empty.
                        If _intaDataToAvgCount(0)(_intMaxBinLoad) > 0 Then
                            dblSum = _dblaSubstitutedValues(0)(_intMaxBinLoad)
                            i = CInt(_intaSubstitutedMODs(0)(_intMaxBinLoad))
                        Else
                            dblSum = dblFuelSpecMax
                            i = CInt(CDSReplaceTags.MaxValue)
                        End If

                        ' Unlike the NOx fill, this walk carries substituted values, e.g. bins 0
                        ' to 2 with averages only in bin 1 (25): bin 2 keeps the flag value and
                        ' bin 0 gets 25, tagged LookBackAvg.
                        For d = _intMaxBinLoad - 1 To 0 Step -1
                            If _intaDataToAvgCount(0)(d) > 0 Then
                                dblSum = _dblaSubstitutedValues(0)(d)
                                i = CInt(_intaSubstitutedMODs(0)(d))
                            Else
                                _dblaSubstitutedValues(0)(d) = dblSum
                                _intaSubstitutedMODs(0)(d) = CType(i, CDSReplaceTags)
                            End If
                        Next d
                End Select

                ' SO2 or Hg substitution; Value is the highest SO2 value for each bin with its own SO2.
                For d = 0 To _intMaxBinLoad
                    ' Group 1 takes the highest lookback value in each bin, the last entry of its
                    ' ascending list.
                    If _intaDataToAvgCount(1)(d) > 0 Then
                        _dblaSubstitutedValues(1)(d) = _dblaDataToAverage(1)(d)(_intaDataToAvgCount(1)(d) - 1)
                        _intaSubstitutedMODs(1)(d) = CDSReplaceTags.LookBackMax
                    Else
                        _dblaSubstitutedValues(1)(d) = dblFuelSpecMax
                        _intaSubstitutedMODs(1)(d) = CDSReplaceTags.MaxValue
                    End If
                Next d

                ' Spec Out SO2 Substitution; bins without SO2 take the value and substitution reason of the next higher bin with SO2.
                Select Case _intSubRule
                    Case CDSSubstitutionRules.StandardFuel, CDSSubstitutionRules.OzoneOnlyFuel
                        ' Same downward fill as for group 0, now over the group 1 values and tags.
                        If _intaDataToAvgCount(1)(_intMaxBinLoad) > 0 Then
                            dblSum = _dblaSubstitutedValues(1)(_intMaxBinLoad)
                            i = CInt(_intaSubstitutedMODs(1)(_intMaxBinLoad))
                        Else
                            dblSum = dblFuelSpecMax
                            i = CInt(CDSReplaceTags.MaxValue)
                        End If

                        For d = _intMaxBinLoad - 1 To 0 Step -1
                            If _intaDataToAvgCount(1)(d) > 0 Then
                                dblSum = _dblaSubstitutedValues(1)(d)
                                i = CInt(_intaSubstitutedMODs(1)(d))
                            Else
                                _dblaSubstitutedValues(1)(d) = dblSum
                                _intaSubstitutedMODs(1)(d) = CType(i, CDSReplaceTags)
                            End If
                        Next d
                End Select
            ' ReplaceWithMax does no work here, so the arrays keep the contents they had before
            ' the call.
            Case CDSSubstitutionRules.ReplaceWithMax 'No SetSubstitutionArray needed.

        End Select

    End Sub
#End Region

End Class
