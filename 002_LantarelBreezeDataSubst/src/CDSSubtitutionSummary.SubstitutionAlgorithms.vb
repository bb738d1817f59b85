' Computes substitute values for hours that the status blocks mark invalid, and returns one entry
' for each replaceable hour inside a requested window. GetSubstitutedValuesCore first validates
' the inputs and raises warnings for fuel-maximum or ozone-season mismatches. It then branches on
' _intSubRule. Gas rules split each invalid block into an initial-substitution segment and a
' lookback segment, and use availability bands, load bins and add-on control status. Fuel rules
' pick values by load bin and cofire state, once per defined fuel when raw data is not used, and
' ReplaceWithMax fills every invalid hour with the fuel maximum. All branches share class state:
' _sbaStatusBlocks, the arrays rebuilt by SetSubstitutionArray and SetInitialSubArray, and the
' availability sources; for some NOx hours the function builds a second summary object and calls
' itself for one hour.
Imports Lantarel.Breeze.DataSubst.CDSDefs

Partial Public Class CDSSubtitutionSummary
#Region " Data Substitution Algorithms "
    ''' <summary>
    ''' Returns only the hours that were substituted, in the order they were produced; the per-fuel
    ''' path sorts them at the end. Every early exit returns the empty array created first, so
    ''' callers get zero entries rather than Nothing. When dblAvailabilityOverride has a value, it
    ''' replaces every availability read from data; the nested NOx call passes 80 here.
    ''' blnDisplayMODC10MsgToUser only changes the message type of the load-bin diagnostic and has
    ''' no effect on any value.
    ''' </summary>
    Private Function GetSubstitutedValuesCore(ByVal dtmTargetDate As DateTime, _
    ByVal intDataCount As Integer, ByVal blnDisplayMODC10MsgToUser As Boolean, _
    ByVal dblAvailabilityOverride As Nullable(Of Double)) As CDSSubstitutionDataArray
        ' Created before any check so that every return path, including validation failures, hands
        ' back a usable empty array.
        Dim sdaSubbedData As New CDSSubstitutionDataArray
        Dim dblMaxValue As Double
        Dim blHaveBeforeHourAverage As Boolean
        Dim blHaveAfterHourAverage As Boolean
        Dim intTargetIndex As Integer
        Dim sdCurr As CDSSubstitutionData
        Dim mdPrevHour As CDSMonitorData
        Dim mdCurrHour As CDSMonitorData
        Dim intCurrIndex As Integer
        Dim intStateStartIndex As Integer
        Dim mdPrevAvail As CDSMonitorData
        Dim intCurrBlockIndex As Integer
        Dim intLatestValidIndex As Integer
        Dim intFuelID As Integer
        Dim intReportedFuelID As Integer
        Dim intUnitsAveraged As Integer
        Dim dblPreviousAvail As Double
        Dim intAvailCount As Integer
        Dim intAvailIndex As Integer
        Dim intStartInvalidBlock As Integer
        Dim intEndInvalidBlock As Integer
        Dim intEndSubbedDataIndex As Integer
        Dim mdCurrAvail As CDSMonitorData
        Dim intBin As Integer
        Dim mdCurrLoad As CDSMonitorData
        Dim blnIsCoFire As Boolean
        ' Decides which source drives this call. True means _mdaRawData holds the monitored hours;
        ' False means the per-fuel series in _mdaaFuelData are used. The choice changes both the
        ' validation just below and the whole fuel-rule branch further down.
        Dim blnUseRawData As Boolean = UseRawDataSetup()

        Dim intFuelIndex As Integer

        If blnUseRawData = True Then
            ' Missing or empty input is reported with a separate message code for each mode, and
            ' the call ends with no entries.
            If _mdaRawData Is Nothing OrElse _mdaRawData.DataCount = 0 Then
                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S038", _
                "No data supplied.")
                ' Nothing else has run yet, so no status block or substitution array has been
                ' touched on this path.
                Return sdaSubbedData
            End If
        Else
            ' Only the first fuel series is checked; the per-fuel branch later reads every defined
            ' fuel's series.
            If _mdaaFuelData(0) Is Nothing OrElse _mdaaFuelData(0).DataCount = 0 Then
                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S039", _
                "No data supplied.")
                Return sdaSubbedData
            End If
        End If

        ' intTargetIndex is the index of the first requested hour, and the window runs to
        ' intTargetIndex + intDataCount - 1. Example: index 100 with a count of 24 covers 100 to
        ' 123.
        intTargetIndex = DateToIndex(dtmTargetDate)
        ' Each guard returns the empty result on failure. They run after the index is computed and
        ' before any status block is read, so a failed range or setup check never reaches the
        ' block walks.
        If CheckIndexRanges(dtmTargetDate, intDataCount, blnUseRawData) = False Then Return sdaSubbedData
        If CheckDataArraySetups(blnUseRawData) = False Then Return sdaSubbedData
        ' Too little history only warns. Substitution still goes ahead with whatever lookback data
        ' is present.
        If HasEnoughData(dtmTargetDate, intDataCount) = False Then
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S060", _
            "Attempting data substitution without supplying enough historical data.")
        End If
        ' Called only for the checks it makes; its result is not used here.
        CheckEndOfSuppliedData(intTargetIndex, intDataCount, blnUseRawData)

        ' When an hourly availability array is supplied it is preferred. Otherwise every
        ' availability lookup below goes through _avsAvailSummary, clamped to its earliest date.
        Dim blHaveAvailability As Boolean = (_mdaAvail IsNot Nothing)
        'Check that we have availability information supplied
        If CheckAvailabilities(dtmTargetDate, intDataCount) = False Then
            Return sdaSubbedData
        End If

        'If we are using a substitution rule that uses fuel specific maxes, check that the 
        'number of defined fuels matches the number of FSMs supplied
        Select Case _intSubRule
            Case CDSSubstitutionRules.OzoneOnlyO2, CDSSubstitutionRules.OzoneNonOzoneO2, _
                 CDSSubstitutionRules.OzoneNonOzoneSO2, CDSSubstitutionRules.OzoneOnlySO2, _
                 CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OzoneNonOzoneNOx
                ' A mismatch only produces a warning, and processing continues with whatever
                ' maxima arrays exist.
                If _intDefinedFuelCount <> _mdaaFuelMaxes.Length Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S074", _
                    "Defined fuel counts inconsistent with fuel specific maximums.  Fuels above " & _
                    (_intDefinedFuelCount - 1) & " will default to fuel index 0.  Fuel count: " & _
                    _intDefinedFuelCount & " Maxima count: " & _mdaaFuelMaxes.Length & ".")
                End If
        End Select

        'Check that data substitution is occurring in the correct seasons...
        Select Case _intSubRule
            Case CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneOnlyO2
                ' The walk starts at the block found for the target index. It stops at the first
                ' block whose start falls outside the ozone season, at the end of the blocks, or
                ' at the first block that ends after the window's last hour. Only the month of
                ' each block's first hour is tested. Example: window 100..123 with blocks 90..109
                ' and 110..119, both blocks are tested, and a third block 120..129 is not.
                Dim blBadIndex As Boolean = False
                Dim stBadData As String = ""
                ' The block index variable is shared with the substitution walks below, each of
                ' which resets it before use.
                intCurrBlockIndex = FindStatusBlockIndex(intTargetIndex)
                Do While (blBadIndex = False) AndAlso (intCurrBlockIndex < _sbaStatusBlocks.Length) AndAlso _
                _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1 <= intTargetIndex + intDataCount - 1
                    Dim testDate As Date = _mdaRawData.IndexToDate(_sbaStatusBlocks(intCurrBlockIndex).intStartIndex)
                    If MonthIsOzoneSeason(testDate.Month) = False Then
                        blBadIndex = True
                        ' Only the first offending date is kept, because the loop stops as soon as
                        ' it is found.
                        stBadData = CStr(_mdaRawData.IndexToDate(_sbaStatusBlocks(intCurrBlockIndex).intStartIndex))
                    End If
                    intCurrBlockIndex += 1
                Loop
                ' Out-of-season data raises a warning naming that block start; substitution is not
                ' blocked.
                If blBadIndex = True Then
                    stBadData = "Attempting to substitute data not in the ozone season with an ozone only " & _
                    "substitution enumeration: " & stBadData
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S075", stBadData)
                End If
            ' Runs the same season walk as above, with its own message code for each data mode.
            Case CDSSubstitutionRules.OzoneOnlyFuel
                'ozone only substitution
                If blnUseRawData = True Then
                    Dim blBadIndex As Boolean = False
                    Dim stBadData As String = ""
                    ' With raw data one set of status blocks covers every fuel, so a single walk
                    ' is enough.
                    intCurrBlockIndex = FindStatusBlockIndex(intTargetIndex)
                    Do While (blBadIndex = False) AndAlso (intCurrBlockIndex < _sbaStatusBlocks.Length) AndAlso _
                    _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1 <= intTargetIndex + intDataCount - 1
                        Dim testDate As Date = _mdaRawData.IndexToDate(_sbaStatusBlocks(intCurrBlockIndex).intStartIndex)
                        If MonthIsOzoneSeason(testDate.Month) = False Then
                            blBadIndex = True
                            stBadData = CStr(_mdaRawData.IndexToDate(_sbaStatusBlocks(intCurrBlockIndex).intStartIndex))
                        End If
                        intCurrBlockIndex += 1
                    Loop
                    If blBadIndex = True Then
                        stBadData = "Attempting to substitute data not in the ozone season with an ozone only " & _
                        "substitution enumeration: " & stBadData
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S076", stBadData)
                    End If
                Else
                    ' Without raw data the status blocks are rebuilt for each defined fuel before
                    ' they are walked, and dates come from the first fuel's series. When this loop
                    ' ends, _sbaStatusBlocks holds the last fuel's blocks.
                    For intFuelIndex = 0 To _intDefinedFuelCount - 1
                        RecalculateStatusBlocks(intFuelIndex)
                        Dim blBadIndex As Boolean = False
                        Dim stBadData As String = ""
                        intCurrBlockIndex = FindStatusBlockIndex(intTargetIndex)
                        Do While (blBadIndex = False) AndAlso (intCurrBlockIndex < _sbaStatusBlocks.Length) AndAlso _
                        _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1 <= intTargetIndex + intDataCount - 1
                            Dim testDate As Date = _mdaaFuelData(0).IndexToDate(_sbaStatusBlocks(intCurrBlockIndex).intStartIndex)
                            If MonthIsOzoneSeason(testDate.Month) = False Then
                                blBadIndex = True
                                stBadData = CStr(_mdaaFuelData(0).IndexToDate(_sbaStatusBlocks(intCurrBlockIndex).intStartIndex))
                            End If
                            intCurrBlockIndex += 1
                        Loop
                        If blBadIndex = True Then
                            stBadData = "Attempting to substitute data not in the ozone season with an ozone only " & _
                            "substitution enumeration: " & stBadData
                            ' A separate warning can be raised for each fuel, so a window can
                            ' produce up to one message per defined fuel.
                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S077", stBadData)
                        End If
                    Next
                End If
        End Select

        ' Gas-style rules. Each invalid block in the window gets a replacement value for every
        ' hour, and the block is split into an initial-substitution segment and a lookback
        ' segment.
        Select Case _intSubRule
            Case CDSSubstitutionRules.StandardNOx, _
            CDSSubstitutionRules.StandardO2, CDSSubstitutionRules.StandardSO2, _
            CDSSubstitutionRules.CoFireSO2, CDSSubstitutionRules.OzoneOnlySO2, _
            CDSSubstitutionRules.OzoneNonOzoneSO2, CDSSubstitutionRules.NonCoFireSO2, _
            CDSSubstitutionRules.COFireO2, CDSSubstitutionRules.CoFireNOx, _
            CDSSubstitutionRules.NonCoFireO2, CDSSubstitutionRules.NonCoFireNOx, _
            CDSSubstitutionRules.OzoneOnlyO2, CDSSubstitutionRules.OzoneNonOzoneO2, _
            CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OzoneNonOzoneNOx, _
            CDSSubstitutionRules.OpBinNOx, CDSSubstitutionRules.NonOpBinNOx, CDSSubstitutionRules.StandardHg

                'Some of the blocks in this sub rule type (specific fuel) have different approaches to fuel designations.
                'Make sure that switch goes here and again below this level.
                intCurrBlockIndex = FindStatusBlockIndex(intTargetIndex)
                ' A block is visited as long as its start is inside the window, so a block that
                ' runs past the last requested hour is still computed. The store test below drops
                ' the hours after the window.
                Do While intCurrBlockIndex < _sbaStatusBlocks.Length AndAlso _
                _sbaStatusBlocks(intCurrBlockIndex).intStartIndex <= intTargetIndex + intDataCount - 1

                    ' Each invalid block is handled on its own, but the run of consecutive invalid
                    ' blocks around it sets the range for the maximum, availability and averaging.
                    ' Example: if blocks 4, 5 and 6 are invalid in a row, processing block 5 gives
                    ' intStartInvalidBlock 4 and intEndInvalidBlock 6.
                    If _sbaStatusBlocks(intCurrBlockIndex).intValidity = CDSValidityTags.Invalid Then
                        intStartInvalidBlock = FindFirstInvalidBlockBefore(intCurrBlockIndex)
                        intEndInvalidBlock = FindLastInvalidBlockAfter(intCurrBlockIndex)
                        ' intEndSubbedDataIndex is the last hour of the whole invalid run. The run
                        ' maximum, the non-hourly availability and the MaxInitialSubIndex test all
                        ' use it.
                        intEndSubbedDataIndex = _sbaStatusBlocks(intEndInvalidBlock).intStartIndex + _
                        _sbaStatusBlocks(intEndInvalidBlock).intBlockSize - 1

                        'Set up fuel Max block values...
                        dblMaxValue = CDbl(_mdaaFuelMaxes(0).RetrieveByIndex(intEndSubbedDataIndex).Value)
                        'sets the hour before after avg...
                        blHaveBeforeHourAverage = False
                        ' The flags and points are reset for every invalid block, so values from a
                        ' previous run cannot carry into this one.
                        blHaveAfterHourAverage = False
                        mdPrevHour = Nothing
                        mdCurrHour = Nothing
                        ' The before-value is the last hour of the nearest valid block before the
                        ' run. It is accepted only when that block is Good and the hour's tag is
                        ' good with a number.
                        intLatestValidIndex = FindFirstValidBlockBefore(intCurrBlockIndex)
                        If _sbaStatusBlocks(intLatestValidIndex).intValidity = CDSValidityTags.Good Then
                            mdPrevHour = _mdaRawData.RetrieveByIndex(_sbaStatusBlocks(intLatestValidIndex).intStartIndex + _sbaStatusBlocks(intLatestValidIndex).intBlockSize - 1)
                            If mdPrevHour IsNot Nothing Then
                                If mdPrevHour.IsTagGoodWithNumber = True Then blHaveBeforeHourAverage = True
                            End If
                        End If
                        ' The after-value is the first hour of the nearest valid block after the
                        ' run, accepted under the same two conditions.
                        intLatestValidIndex = FindFirstValidBlockAfter(intCurrBlockIndex)
                        If _sbaStatusBlocks(intLatestValidIndex).intValidity = CDSValidityTags.Good Then
                            mdCurrHour = _mdaRawData.RetrieveByIndex(_sbaStatusBlocks(intLatestValidIndex).intStartIndex)
                            If mdCurrHour IsNot Nothing Then
                                If mdCurrHour.IsTagGoodWithNumber = True Then blHaveAfterHourAverage = True
                            End If
                        End If
                        'Set Hour before after average...
                        If blHaveBeforeHourAverage = True AndAlso blHaveAfterHourAverage = True Then
                            ' Example: before 40 and after 60 give 50. With only the before-value
                            ' of 40, the result is 40. With neither, the result is the run maximum
                            ' tagged MaxValue. The result goes into the field
                            ' _mdHourBeforeAfterAvg, so after the call it reflects the last block
                            ' processed.
                            _mdHourBeforeAfterAvg.Value = (CDbl(mdPrevHour.Value) + CDbl(mdCurrHour.Value)) / 2
                            _mdHourBeforeAfterAvg.Tag = CDSReplaceTags.LookbackPeriodAverage
                        ElseIf blHaveBeforeHourAverage = True Then
                            _mdHourBeforeAfterAvg.Value = CDbl(mdPrevHour.Value)
                            _mdHourBeforeAfterAvg.Tag = CDSReplaceTags.LookbackPeriodAverage
                        ElseIf blHaveAfterHourAverage = True Then
                            _mdHourBeforeAfterAvg.Value = CDbl(mdCurrHour.Value)
                            _mdHourBeforeAfterAvg.Tag = CDSReplaceTags.LookbackPeriodAverage
                        Else
                            ' The run maximum already holds a number here, even when neither
                            ' neighbouring hour is usable.
                            _mdHourBeforeAfterAvg.Value = dblMaxValue
                            _mdHourBeforeAfterAvg.Tag = CDSReplaceTags.MaxValue
                        End If

                        If _intSubRule = CDSSubstitutionRules.OpBinNOx Then
                            ' For OpBinNOx the value is forced to 0 while the tag chosen above is
                            ' kept.
                            _mdHourBeforeAfterAvg.Value = 0
                        End If

                        ' This is the block-level availability. In hourly mode it is read at the
                        ' first hour of the run. A date before the hourly array clamps to element
                        ' 0, and a date before the summary's earliest date clamps to that earliest
                        ' date. The summary branch also queries the run's start.
                        If _blnUseHourlyAvail = True Then
                            If blHaveAvailability = True Then
                                intAvailIndex = _mdaAvail.DateToIndex( _
                                 _mdaRawData.IndexToDate(_sbaStatusBlocks(intStartInvalidBlock).intStartIndex))

                                If intAvailIndex < 0 Then
                                    mdPrevAvail = _mdaAvail.RetrieveByIndex(0)
                                Else
                                    mdPrevAvail = _mdaAvail.RetrieveByIndex(intAvailIndex)
                                End If
                            Else
                                ' Without an hourly array the summary is asked for one hour. A run
                                ' that starts before its earliest date reads that earliest date
                                ' instead.
                                If _avsAvailSummary.EarliestDataDate > _
                                _mdaRawData.IndexToDate(_sbaStatusBlocks(intStartInvalidBlock).intStartIndex) Then
                                    mdPrevAvail = _avsAvailSummary.GetAvailabilities( _
                                     _avsAvailSummary.EarliestDataDate, 1).RetrieveByIndex(0)
                                Else
                                    mdPrevAvail = _avsAvailSummary.GetAvailabilities( _
                                     _mdaRawData.IndexToDate(_sbaStatusBlocks(intStartInvalidBlock).intStartIndex), _
                                     1).RetrieveByIndex(0)
                                End If
                            End If
                        Else
                            ' Outside hourly mode, availability is read at the run's last hour. In
                            ' the array branch, no clamp is applied to a negative index.
                            If blHaveAvailability = True Then
                                mdPrevAvail = _mdaAvail.RetrieveByIndex(_mdaAvail.DateToIndex( _
                                _mdaRawData.IndexToDate(intEndSubbedDataIndex)))
                            Else
                                mdPrevAvail = _avsAvailSummary.GetAvailabilities( _
                                 _mdaRawData.IndexToDate(intEndSubbedDataIndex), 1).RetrieveByIndex(0)
                            End If
                        End If

                        ' Missing or non-numeric availability counts as 0, which puts the run in
                        ' the lowest availability band.
                        If mdPrevAvail IsNot Nothing AndAlso IsNumeric(mdPrevAvail.Value) Then
                            dblPreviousAvail = CDbl(mdPrevAvail.Value)
                        Else
                            dblPreviousAvail = 0.0#
                        End If

                        ' The override is applied after the lookup, so it takes precedence over
                        ' both sources.
                        If dblAvailabilityOverride.HasValue = True Then
                            dblPreviousAvail = dblAvailabilityOverride.Value
                        End If
                        ' The count of invalid units in the run is passed, along with the
                        ' availability, to every SetSubstitutionArray rebuild for this block.
                        intAvailCount = FindInvalidCount(intStartInvalidBlock, intEndInvalidBlock)

                        ' Averaging ends at the hour just before the run, and a run starting at
                        ' index 0 or earlier uses 0 as its end. The returned count decides below
                        ' whether there is enough history for lookback values.
                        If _sbaStatusBlocks(intStartInvalidBlock).intStartIndex <= 0 Then
                            intUnitsAveraged = SetDataToAverage(0, -1)
                        Else
                            intUnitsAveraged = SetDataToAverage( _
                             _sbaStatusBlocks(intStartInvalidBlock).intStartIndex - 1, -1)
                        End If

                        ' The two cases differ only in their threshold constant.
                        ' intStateStartIndex marks the last hour filled from the
                        ' initial-substitution arrays; the hours after it, up to the block's end,
                        ' use the lookback arrays.
                        Select Case _intSubRule
                            'Start o2 so2 here
                            Case CDSSubstitutionRules.StandardSO2, CDSSubstitutionRules.StandardO2, _
                                CDSSubstitutionRules.COFireO2, CDSSubstitutionRules.CoFireSO2, _
                                CDSSubstitutionRules.NonCoFireO2, CDSSubstitutionRules.NonCoFireSO2, _
                                CDSSubstitutionRules.OzoneOnlyO2, CDSSubstitutionRules.OzoneNonOzoneO2, _
                                CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneNonOzoneSO2, _
                                CDSSubstitutionRules.StandardHg
                                ' With enough averaged hours, only the lookback arrays are built.
                                ' intStateStartIndex is set to the hour before the block, so the
                                ' initial loop below runs zero times.
                                If intUnitsAveraged >= CDSDefs.CDSSO2_NeededValidHours Then
                                    'all invalid data, data not uniform start time
                                    SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                    intStateStartIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex - 1
                                ElseIf intEndSubbedDataIndex < MaxInitialSubIndex() Then
                                    'invalid block is in the initial sub period
                                    SetInitialSubArray(9999)
                                    ' The run ends before MaxInitialSubIndex, so only the initial
                                    ' arrays are built. intStateStartIndex becomes the block's
                                    ' last hour, so the lookback loop runs zero times.
                                    intStateStartIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1
                                Else
                                    'invalid block starts before initial sub but extends into the initial sub period (or beyond)
                                    SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                    ' Both sets of arrays are built, and the block is split at
                                    ' MaxInitialSubIndex, clamped to the block. Example: for block
                                    ' 10..19 with MaxInitialSubIndex 14, hours 10..14 use initial
                                    ' values and hours 15..19 use lookback values. With 5, the
                                    ' split becomes 9 and the whole block uses lookback. The end
                                    ' clamp applies when a later block in the same run reaches
                                    ' past MaxInitialSubIndex.
                                    SetInitialSubArray(9999)
                                    intStateStartIndex = MaxInitialSubIndex()
                                    If _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                                    _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1 < intStateStartIndex Then
                                        intStateStartIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                                         _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1
                                    ElseIf _sbaStatusBlocks(intCurrBlockIndex).intStartIndex > intStateStartIndex Then
                                        intStateStartIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex - 1
                                    End If
                                End If
                            Case CDSSubstitutionRules.StandardNOx, CDSSubstitutionRules.CoFireNOx, _
                                CDSSubstitutionRules.NonCoFireNOx, CDSSubstitutionRules.OzoneOnlyNOx, _
                                CDSSubstitutionRules.OzoneNonOzoneNOx, CDSSubstitutionRules.OpBinNOx, _
                                CDSSubstitutionRules.NonOpBinNOx
                                ' Uses the same three-way split as the SO2, O2 and Hg case, with
                                ' the NOx threshold.
                                If intUnitsAveraged >= CDSDefs.CDSNOx_NeededValidHours Then
                                    'all invalid data, data not uniform start time
                                    SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                    intStateStartIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex - 1
                                ElseIf intEndSubbedDataIndex < MaxInitialSubIndex() Then
                                    'invalid block is in the initial sub period
                                    SetInitialSubArray(9999)
                                    intStateStartIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1
                                Else
                                    'invalid block starts before initial sub but extends into the initial sub period (or beyond)
                                    SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                    SetInitialSubArray(9999)
                                    intStateStartIndex = MaxInitialSubIndex()
                                    If _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                                    _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1 < intStateStartIndex Then
                                        intStateStartIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                                         _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1
                                    ElseIf _sbaStatusBlocks(intCurrBlockIndex).intStartIndex > intStateStartIndex Then
                                        intStateStartIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex - 1
                                    End If
                                End If
                        End Select


                        'start populating the Substitution array
                        Select Case _intSubRule
                            'populate the substiution arrray
                            Case CDSSubstitutionRules.StandardSO2, CDSSubstitutionRules.StandardO2, _
                                 CDSSubstitutionRules.COFireO2, CDSSubstitutionRules.CoFireSO2, _
                                 CDSSubstitutionRules.NonCoFireO2, CDSSubstitutionRules.NonCoFireSO2, _
                                 CDSSubstitutionRules.OzoneOnlyO2, CDSSubstitutionRules.OzoneNonOzoneO2, _
                                 CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneNonOzoneSO2, _
                                 CDSSubstitutionRules.StandardHg
                                ' Initial segment, from the block start through
                                ' intStateStartIndex. Every value comes from the first row and
                                ' first column of the initial arrays, so the fuel choice below
                                ' matters only for the maximum fallback and the reported fuel
                                ' fields.
                                For intCurrIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex To intStateStartIndex
                                    'try everything with normal fuel level update to avoid the messy switch statement 
                                    'later for values that don't need it
                                    Select Case _intSubRule
                                        Case CDSSubstitutionRules.CoFireSO2, CDSSubstitutionRules.COFireO2
                                            ' CoFire rules send cofired and unknown fuels to index
                                            ' _intDefinedFuelCount, one past the defined fuels,
                                            ' and report fuel -1. A defined fuel keeps its own
                                            ' index and is reported as itself.
                                            intFuelID = CInt(FindFuelStatus(intCurrIndex).Value)
                                            intReportedFuelID = intFuelID
                                            blnIsCoFire = False
                                            If intFuelID = CoFiredFuel Then
                                                intFuelID = _intDefinedFuelCount
                                                intReportedFuelID = -1
                                                blnIsCoFire = True
                                            ElseIf intFuelID >= 0 AndAlso intFuelID < _intDefinedFuelCount Then
                                            Else
                                                intFuelID = _intDefinedFuelCount
                                                intReportedFuelID = -1
                                            End If
                                        ' NonCoFire rules map a cofired or unknown fuel to the
                                        ' defined fuel with the highest maximum at this hour.
                                        ' Because the comparison is >=, a later fuel wins ties,
                                        ' and a pair is compared only when both values are
                                        ' numeric. Example: maxima 50, 70, 70 pick fuel 2.
                                        Case CDSSubstitutionRules.NonCoFireSO2, CDSSubstitutionRules.NonCoFireO2
                                            intFuelID = CInt(FindFuelStatus(intCurrIndex).Value)
                                            intReportedFuelID = intFuelID
                                            blnIsCoFire = False
                                            'we have raw data...
                                            If intFuelID = CoFiredFuel Then
                                                'cofired
                                                blnIsCoFire = True
                                                intFuelID = 0
                                                intReportedFuelID = -1
                                                For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                    If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                    IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        'find the highest
                                                        If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                         CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                            intFuelID = intFuelIndex
                                                        End If
                                                    End If
                                                Next intFuelIndex
                                            ElseIf intFuelID < 0 OrElse intFuelID >= _intDefinedFuelCount Then
                                                'invalid (or none-type) fuel designation
                                                intFuelID = 0
                                                intReportedFuelID = -1
                                                For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                    If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                     IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        'find the highest
                                                        If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                         CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                            intFuelID = intFuelIndex
                                                        End If
                                                    End If
                                                Next intFuelIndex
                                            End If
                                        ' Rules that do not depend on fuel ignore fuel status and
                                        ' use index 0.
                                        Case Else
                                            'not specific to a fuel
                                            intFuelID = 0
                                            intReportedFuelID = -1
                                            blnIsCoFire = False

                                    End Select

                                    'do data set up for current hour.. 
                                    'Make sure not to substitute part of an init data block because it can yield inconsistent
                                    'results depending on start times and data block sizes.  The whole initial sub data block
                                    'must be substituted, otherwise, wait to substitute it.
                                    mdCurrHour = _mdaRawData.RetrieveByIndex(intCurrIndex)
                                    ' A missing raw hour is replaced by an empty point, so the
                                    ' store test below can still read its tag.
                                    If mdCurrHour Is Nothing Then mdCurrHour = New CDSMonitorData
                                    mdPrevHour = New CDSMonitorData
                                    ' The substitute starts from the first initial value and MOD.
                                    ' If its replace method is a maximum type, the hour's fuel
                                    ' maximum then overrides the value.
                                    mdPrevHour.Value = _dblaInitialSubValues(0)(0)
                                    mdPrevHour.Tag = _intaInitialSubMODs(0)(0)
                                    'make sure that the value of the current raw data from the final validation result is not
                                    'a MOD C 10, unless the GDC returned a MOD C 10, in which case we want to keep it, as this
                                    'is the initial substitution MOD taken from the status block identification step.
                                    If mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValue OrElse _
                                    mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValueInitial Then
                                        ' Index _intDefinedFuelCount lies past the defined fuels,
                                        ' so the fuel with the highest maximum is chosen before
                                        ' any maximum is read. Example: with two fuels whose
                                        ' maxima are 300 and 450, fuel 1 is used.
                                        If intFuelID >= _intDefinedFuelCount Then
                                            intFuelID = 0
                                            For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                 IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                    'find the highest
                                                    If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                     CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        intFuelID = intFuelIndex
                                                    End If
                                                End If
                                            Next intFuelIndex
                                        End If
                                        ' A non-numeric maximum falls back to 9999. In both cases
                                        ' the tag is rewritten from ReplaceMethod.
                                        mdCurrAvail = _mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex)
                                        If IsNumeric(mdCurrAvail.Value) = True Then
                                            mdPrevHour.Value = CDbl(mdCurrAvail.Value)
                                            mdPrevHour.Tag = CInt(mdPrevHour.ReplaceMethod)
                                        Else
                                            mdPrevHour.Value = 9999
                                            mdPrevHour.Tag = CInt(mdPrevHour.ReplaceMethod)
                                        End If
                                    End If
                                    ' Each hour gets a new entry and a new substitute point, so
                                    ' later changes to one hour do not touch another.
                                    sdCurr = New CDSSubstitutionData
                                    sdCurr.PreviousData = mdCurrHour
                                    sdCurr.ReplacedData = mdPrevHour

                                    'set availability status based on last hour... using hourly or more specific availability
                                    If _blnUseHourlyAvail = True Then
                                        If blHaveAvailability = True Then
                                            intAvailIndex = _mdaAvail.DateToIndex( _
                                             _mdaRawData.IndexToDate(intCurrIndex))

                                            If intAvailIndex < 0 Then
                                                mdPrevAvail = _mdaAvail.RetrieveByIndex(0)
                                            Else
                                                mdPrevAvail = _mdaAvail.RetrieveByIndex(intAvailIndex)
                                            End If
                                        Else
                                            If _avsAvailSummary.EarliestDataDate > _
                                            _mdaRawData.IndexToDate(intCurrIndex) Then
                                                mdPrevAvail = _avsAvailSummary.GetAvailabilities( _
                                                 _avsAvailSummary.EarliestDataDate, 1).RetrieveByIndex(0)
                                            Else
                                                mdPrevAvail = _avsAvailSummary.GetAvailabilities( _
                                                 _mdaRawData.IndexToDate(intCurrIndex), 1).RetrieveByIndex(0)
                                            End If
                                        End If

                                        If mdPrevAvail IsNot Nothing AndAlso IsNumeric(mdPrevAvail.Value) Then
                                            sdCurr.Availability = CDbl(mdPrevAvail.Value)
                                        Else
                                            sdCurr.Availability = 0.0#
                                        End If
                                    Else
                                        sdCurr.Availability = dblPreviousAvail
                                    End If

                                    ' The override is applied in both modes here.
                                    If dblAvailabilityOverride.HasValue = True Then
                                        sdCurr.Availability = dblAvailabilityOverride.Value
                                    End If

                                    'set the substuted value
                                    sdCurr.TimeStamp = _mdaRawData.IndexToDate(intCurrIndex)
                                    sdCurr.IsCoFire = blnIsCoFire
                                    sdCurr.FuelID = intReportedFuelID

                                    ' Every hour of the block is computed, including hours before
                                    ' intTargetIndex. Only hours inside the window whose raw tag is
                                    ' replaceable are stored. Hours before the window still matter
                                    ' in the lookback loop, where their availability can change
                                    ' the band and rebuild the substitution arrays for later
                                    ' hours.
                                    If intCurrIndex < intTargetIndex + intDataCount AndAlso _
                                    intCurrIndex >= intTargetIndex AndAlso _
                                    sdCurr.PreviousData.IsTagNonReplaceable = False Then
                                        ' DataCount is raised before storing, so each entry lands
                                        ' at the next free position starting from 0.
                                        sdaSubbedData.DataCount += 1
                                        sdaSubbedData.StoreByIndex(sdaSubbedData.DataCount - 1, sdCurr)
                                    End If
                                Next

                                'set the values to the lookback period output
                                For intCurrIndex = intStateStartIndex + 1 To _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                                _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1
                                    'these types have a different approach to determining fuel type, so use a modifier that accounts for that.
                                    Select Case _intSubRule
                                        ' Lookback segment, from intStateStartIndex + 1 to the
                                        ' block's last hour. The fuel index now selects the row of
                                        ' the lookback arrays, so each rule maps its fuel again
                                        ' here, with the same mappings as in the initial segment.
                                        Case CDSSubstitutionRules.CoFireSO2, CDSSubstitutionRules.COFireO2
                                            intFuelID = CInt(FindFuelStatus(intCurrIndex).Value)
                                            intReportedFuelID = intFuelID
                                            blnIsCoFire = False
                                            If intFuelID = CoFiredFuel Then
                                                'cofired
                                                intFuelID = _intDefinedFuelCount
                                                intReportedFuelID = -1
                                                blnIsCoFire = True
                                            ElseIf intFuelID >= 0 AndAlso intFuelID < _intDefinedFuelCount Then
                                                'valid non-cofired fuel designation
                                            Else
                                                'invalid (or none-type) fuel designation
                                                intFuelID = _intDefinedFuelCount
                                                intReportedFuelID = -1
                                            End If
                                        Case CDSSubstitutionRules.NonCoFireSO2, CDSSubstitutionRules.NonCoFireO2
                                            intFuelID = CInt(FindFuelStatus(intCurrIndex).Value)
                                            intReportedFuelID = intFuelID
                                            blnIsCoFire = False
                                            'we have raw data...
                                            If intFuelID = CoFiredFuel Then
                                                'cofired
                                                blnIsCoFire = True
                                                intFuelID = 0
                                                intReportedFuelID = -1
                                                For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                    If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                    IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        'find the highest
                                                        If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                         CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                            intFuelID = intFuelIndex
                                                        End If
                                                    End If
                                                Next intFuelIndex
                                            ElseIf intFuelID < 0 OrElse intFuelID >= _intDefinedFuelCount Then
                                                'invalid (or none-type) fuel designation
                                                intFuelID = 0
                                                intReportedFuelID = -1
                                                For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                    If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                     IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        'find the highest
                                                        If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                         CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                            intFuelID = intFuelIndex
                                                        End If
                                                    End If
                                                Next intFuelIndex
                                            End If
                                        ' Rules without fuel-specific arrays use row 0.
                                        Case CDSSubstitutionRules.StandardSO2, CDSSubstitutionRules.StandardO2, _
                                        CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneOnlyO2, _
                                        CDSSubstitutionRules.StandardHg
                                            'not specific to a fuel
                                            intFuelID = 0
                                            intReportedFuelID = -1
                                            blnIsCoFire = False
                                        ' Ozone/non-ozone rules use row 0 in the ozone season and
                                        ' row 1 otherwise. The season is judged by the month of
                                        ' the run's last hour, so every hour of the run uses the
                                        ' same row.
                                        Case CDSSubstitutionRules.OzoneNonOzoneSO2, CDSSubstitutionRules.OzoneNonOzoneO2
                                            'ozone non-ozone
                                            If MonthIsOzoneSeason(_mdaRawData.IndexToDate(intEndSubbedDataIndex).Month) = True Then
                                                intFuelID = 0
                                            Else
                                                intFuelID = 1
                                            End If
                                            intReportedFuelID = -1
                                            blnIsCoFire = False
                                    End Select
                                    sdCurr = New CDSSubstitutionData
                                    mdCurrHour = _mdaRawData.RetrieveByIndex(intCurrIndex)
                                    ' A missing raw hour becomes an empty point, as in the initial
                                    ' segment.
                                    If mdCurrHour Is Nothing Then mdCurrHour = New CDSMonitorData


                                    'set the availability
                                    'set availability status based on last hour... using hourly or more specific availability
                                    If _blnUseHourlyAvail = True Then
                                        ' In hourly mode availability is looked up for each hour.
                                        ' The override is applied only in this branch, because in
                                        ' the other branch dblPreviousAvail already carries it.
                                        If blHaveAvailability = True Then
                                            intAvailIndex = _mdaAvail.DateToIndex( _
                                             _mdaRawData.IndexToDate(intCurrIndex))

                                            If intAvailIndex < 0 Then
                                                mdPrevAvail = _mdaAvail.RetrieveByIndex(0)
                                            Else
                                                mdPrevAvail = _mdaAvail.RetrieveByIndex(intAvailIndex)
                                            End If
                                        Else
                                            If _avsAvailSummary.EarliestDataDate > _
                                            _mdaRawData.IndexToDate(intCurrIndex) Then
                                                mdPrevAvail = _avsAvailSummary.GetAvailabilities( _
                                                 _avsAvailSummary.EarliestDataDate, 1).RetrieveByIndex(0)
                                            Else
                                                mdPrevAvail = _avsAvailSummary.GetAvailabilities( _
                                                 _mdaRawData.IndexToDate(intCurrIndex), 1).RetrieveByIndex(0)
                                            End If
                                        End If

                                        If mdPrevAvail IsNot Nothing AndAlso IsNumeric(mdPrevAvail.Value) Then
                                            sdCurr.Availability = CDbl(mdPrevAvail.Value)
                                        Else
                                            sdCurr.Availability = 0.0#
                                        End If

                                        If dblAvailabilityOverride.HasValue = True Then
                                            sdCurr.Availability = dblAvailabilityOverride.Value
                                        End If

                                        'if availability is increased make sure that if we get below 100, 90, 80% that 
                                        'we use the new, higher value rather than the old lower value
                                        If intCurrIndex > intStateStartIndex Then
                                            'The calculation of dblTestVal may be confusing. It is using integer division to solve for the average of the
                                            '4 possible numbers 100%, 90%, 80% and the 0% (since 0% isn't needed we can throw it away and get 90%, 80% and 70%)
                                            '=(A+(B+C+D)/(2^2)-1 as a shortcut method for average of four plus performing an integer division, 
                                            'however the arithmetic's not as easy to see, so I have hardcoded the values above.
                                            Dim dblTestVal1 As Double = 95.0#
                                            Dim dblTestVal2 As Double = 90.0#
                                            Dim dblTestVal3 As Double = 80.0#
                                            ' For Hg the three band limits move down by 10 points.
                                            If _intSubRule = CDSSubstitutionRules.StandardHg Then
                                                dblTestVal1 = 90.0#
                                                dblTestVal2 = 80.0#
                                                dblTestVal3 = 70.0#
                                            End If
                                            ' The arrays are rebuilt only when this hour's
                                            ' availability falls in a different band from
                                            ' dblPreviousAvail. The bands are: at or above the
                                            ' first limit, between the first and second, between
                                            ' the second and third, and below the third. Example
                                            ' with 95/90/80: previous 92 and current 96 trigger a
                                            ' rebuild; previous 85 and current 88 stay in the same
                                            ' band and keep the arrays. The new value then applies
                                            ' to the later hours.
                                            If sdCurr.Availability >= dblTestVal1 AndAlso dblPreviousAvail < dblTestVal1 Then
                                                dblPreviousAvail = sdCurr.Availability
                                                SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                            ElseIf sdCurr.Availability >= dblTestVal2 AndAlso sdCurr.Availability < dblTestVal1 AndAlso _
                                            (dblPreviousAvail >= dblTestVal1 OrElse dblPreviousAvail < dblTestVal2) Then
                                                dblPreviousAvail = sdCurr.Availability
                                                SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                            ElseIf sdCurr.Availability >= dblTestVal3 AndAlso sdCurr.Availability < dblTestVal2 AndAlso _
                                            (dblPreviousAvail >= dblTestVal2 OrElse dblPreviousAvail < dblTestVal3) Then
                                                dblPreviousAvail = sdCurr.Availability
                                                SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                            ElseIf dblPreviousAvail >= dblTestVal3 AndAlso sdCurr.Availability < dblTestVal3 Then
                                                dblPreviousAvail = sdCurr.Availability
                                                SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                            End If
                                        End If
                                    Else
                                        ' Outside hourly mode every hour reports the run's
                                        ' availability, and no rebuild happens.
                                        sdCurr.Availability = dblPreviousAvail
                                    End If

                                    'get the data into a freshly made monitor data point
                                    mdPrevHour = New CDSMonitorData
                                    ' Lookback values for SO2, O2 and Hg always come from column 0
                                    ' of the chosen fuel row.
                                    mdPrevHour.Value = _dblaSubstitutedValues(intFuelID)(0)

                                    'Change from previous behavior:  if the initial substitution mod (specificed in the Sub Array)
                                    'was 10, go ahead and report it, DO NOT flip it to a fuel specific max unless the initial sub MOD
                                    'was an 11 (use future sub)
                                    mdPrevHour.Tag = _intaSubstitutedMODs(intFuelID)(0)
                                    If mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValue OrElse _
                                    mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValueInitial Then
                                        ' OzoneNonOzoneSO2 reads the maximum from fuel 0 whichever
                                        ' row supplied the value. OzoneNonOzoneO2 is not in this
                                        ' test, so it goes through the general path below and
                                        ' reads the maximum for its own row.
                                        If _intSubRule = CDSSubstitutionRules.OzoneNonOzoneSO2 Then
                                            'handled differently ...
                                            mdCurrAvail = _mdaaFuelMaxes(0).RetrieveByIndex(intCurrIndex)
                                            If IsNumeric(mdCurrAvail.Value) = True Then
                                                mdPrevHour.Value = CDbl(mdCurrAvail.Value)
                                            Else
                                                mdPrevHour.Value = 9999
                                            End If
                                        Else
                                            ' As in the initial segment, index
                                            ' _intDefinedFuelCount is mapped to the
                                            ' highest-maximum fuel before its maximum is read.
                                            ' Unlike there, the tag is left as it came from the
                                            ' arrays.
                                            If intFuelID >= _intDefinedFuelCount Then
                                                intFuelID = 0
                                                For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                    If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                     IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        'find the highest
                                                        If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                         CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                            intFuelID = intFuelIndex
                                                        End If
                                                    End If
                                                Next intFuelIndex
                                            End If
                                            mdCurrAvail = _mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex)
                                            If IsNumeric(mdCurrAvail.Value) = True Then
                                                mdPrevHour.Value = CDbl(mdCurrAvail.Value)
                                            Else
                                                mdPrevHour.Value = 9999
                                            End If
                                        End If
                                    End If

                                    'set the substuted value
                                    sdCurr.PreviousData = mdCurrHour
                                    ' The entry is filled only after the array values and the
                                    ' maximum override are settled.
                                    sdCurr.ReplacedData = mdPrevHour
                                    sdCurr.IsCoFire = blnIsCoFire
                                    sdCurr.FuelID = intReportedFuelID
                                    sdCurr.TimeStamp = _mdaRawData.IndexToDate(intCurrIndex)

                                    ' Uses the same window and replaceability filter as the
                                    ' initial segment, so hours before the window still rebuild
                                    ' the arrays but are not returned.
                                    If intCurrIndex < intTargetIndex + intDataCount AndAlso _
                                    intCurrIndex >= intTargetIndex AndAlso _
                                    sdCurr.PreviousData.IsTagNonReplaceable = False Then
                                        sdaSubbedData.DataCount += 1
                                        sdaSubbedData.StoreByIndex(sdaSubbedData.DataCount - 1, sdCurr)
                                    End If
                                Next
                            ' NOx rules. The initial segment reads the initial arrays by load bin,
                            ' and add-on control status can change its value. The lookback segment
                            ' applies several tag-dependent adjustments in a fixed order.
                            Case CDSSubstitutionRules.StandardNOx, CDSSubstitutionRules.CoFireNOx, _
                                CDSSubstitutionRules.NonCoFireNOx, CDSSubstitutionRules.OzoneOnlyNOx, _
                                CDSSubstitutionRules.OzoneNonOzoneNOx, CDSSubstitutionRules.OpBinNOx, _
                                CDSSubstitutionRules.NonOpBinNOx
                                'NOx
                                For intCurrIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex To intStateStartIndex
                                    'try everything with normal fuel level update to avoid the messy switch statement 
                                    'later for values that don't need it
                                    Select Case _intSubRule
                                        ' CoFireNOx maps cofired and unknown fuels to index
                                        ' _intDefinedFuelCount, as the CoFire SO2 and O2 rules do.
                                        Case CDSSubstitutionRules.CoFireNOx
                                            'find which fuel is being combusted --- only uses issued fuel status
                                            'only uses the fuel maximum total
                                            intFuelID = CInt(FindFuelStatus(intCurrIndex).Value)
                                            intReportedFuelID = intFuelID
                                            blnIsCoFire = False
                                            If intFuelID = CoFiredFuel Then
                                                'cofired
                                                intFuelID = _intDefinedFuelCount
                                                intReportedFuelID = -1
                                                blnIsCoFire = True
                                            ElseIf intFuelID >= 0 AndAlso intFuelID < _intDefinedFuelCount Then
                                                'valid non-cofired fuel designation
                                            Else
                                                'invalid (or none-type) fuel designation
                                                intFuelID = _intDefinedFuelCount
                                                intReportedFuelID = -1
                                            End If
                                        ' Uses the same highest-maximum choice as the NonCoFire
                                        ' SO2 and O2 rules.
                                        Case CDSSubstitutionRules.NonCoFireNOx
                                            'find which fuel is being combusted --- only uses issued fuel status
                                            'only uses the fuel maximum total
                                            intFuelID = CInt(FindFuelStatus(intCurrIndex).Value)
                                            intReportedFuelID = intFuelID
                                            blnIsCoFire = False
                                            If intFuelID = CoFiredFuel Then
                                                'cofired
                                                blnIsCoFire = True
                                                intFuelID = 0
                                                intReportedFuelID = -1
                                                For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                    If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                    IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        'find the highest
                                                        If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                         CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                            intFuelID = intFuelIndex
                                                        End If
                                                    End If
                                                Next intFuelIndex
                                            ElseIf intFuelID < 0 OrElse intFuelID >= _intDefinedFuelCount Then
                                                'invalid (or none-type) fuel designation
                                                intFuelID = 0
                                                intReportedFuelID = -1
                                                For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                    If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                     IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        'find the highest
                                                        If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                         CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                            intFuelID = intFuelIndex
                                                        End If
                                                    End If
                                                Next intFuelIndex
                                            End If
                                        Case Else
                                            'all other designations -- not specific to a fuel
                                            intFuelID = 0
                                            intReportedFuelID = -1
                                            blnIsCoFire = False
                                    End Select

                                    'select cases below use bin count
                                    Select Case _intSubRule
                                        ' Chooses the load bin. NonOpBinNOx always uses bin 0.
                                        ' OpBinNOx keeps only loads from 1 to _intMaxBinLoad and
                                        ' marks anything else, including a non-numeric load, as
                                        ' -1. Other rules clamp the load into 1.._intMaxBinLoad
                                        ' and treat a missing load as the top bin. Example with
                                        ' _intMaxBinLoad 10: load 12 gives -1 for OpBinNOx and 10
                                        ' otherwise; load 0 gives -1 and 1.
                                        Case CDSSubstitutionRules.NonOpBinNOx
                                            intBin = 0 'non-op bin
                                        Case CDSSubstitutionRules.OpBinNOx
                                            mdCurrLoad = _mdaLoadData.RetrieveByIndex(intCurrIndex)
                                            If mdCurrLoad Is Nothing Then mdCurrLoad = New CDSMonitorData
                                            If IsNumeric(mdCurrLoad.Value) = True Then
                                                ' CInt rounds a fractional load to the nearest
                                                ' integer, with halves going to the even integer,
                                                ' before the range test.
                                                intBin = CInt(mdCurrLoad.Value)
                                                If intBin < 1 Then
                                                    intBin = -1 'bug in op bin tracking array
                                                ElseIf intBin > _intMaxBinLoad Then
                                                    intBin = -1 'insufficient load provided
                                                Else 'bin is where it should be (1-10, 1-5,ect.)
                                                End If
                                            Else
                                                intBin = -1 'invalid load data
                                            End If
                                        Case Else
                                            mdCurrLoad = _mdaLoadData.RetrieveByIndex(intCurrIndex)
                                            If mdCurrLoad Is Nothing Then mdCurrLoad = New CDSMonitorData
                                            If IsNumeric(mdCurrLoad.Value) = True Then
                                                intBin = CInt(mdCurrLoad.Value)
                                                If intBin < 1 Then
                                                    intBin = 1 'minimum = 1
                                                ElseIf intBin > _intMaxBinLoad Then
                                                    intBin = _intMaxBinLoad 'maximum = max bin load
                                                End If
                                            Else
                                                intBin = _intMaxBinLoad 'return number of bins when load missing
                                            End If

                                    End Select


                                    'set up the current monitor data point
                                    'if it's raw data, don't have the exact value (when simulated)
                                    mdCurrHour = _mdaRawData.RetrieveByIndex(intCurrIndex)
                                    If mdCurrHour Is Nothing Then mdCurrHour = New CDSMonitorData

                                    'set up the substitute monitor data point
                                    mdPrevHour = New CDSMonitorData
                                    If intBin < 0 Then
                                        ' Bin -1 takes the run maximum with a MaxValue tag.
                                        ' Otherwise the initial value and MOD for row 0 at this
                                        ' bin are used, so the fuel choice affects only the
                                        ' maximum lookup.
                                        mdPrevHour.Value = dblMaxValue
                                        mdPrevHour.Tag = CDSReplaceTags.MaxValue
                                    Else
                                        mdPrevHour.Value = _dblaInitialSubValues(0)(intBin)
                                        mdPrevHour.Tag = _intaInitialSubMODs(0)(intBin)
                                    End If
                                    If mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValue OrElse _
                                    mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValueInitial Then
                                        ' If the fuel index is _intDefinedFuelCount or more, it is
                                        ' remapped to the highest-maximum fuel before the maximum
                                        ' is read. A non-numeric maximum gives 9999.
                                        If intFuelID >= _intDefinedFuelCount Then
                                            intFuelID = 0
                                            For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                 IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                    'find the highest
                                                    If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                     CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        intFuelID = intFuelIndex
                                                    End If
                                                End If
                                            Next intFuelIndex
                                        End If
                                        mdCurrAvail = _mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex)
                                        If IsNumeric(mdCurrAvail.Value) = True Then
                                            mdPrevHour.Value = CDbl(mdCurrAvail.Value)
                                            mdPrevHour.Tag = CInt(mdPrevHour.ReplaceMethod)
                                        Else
                                            mdPrevHour.Value = 9999
                                            mdPrevHour.Tag = CInt(mdPrevHour.ReplaceMethod)
                                        End If
                                    End If
                                    sdCurr = New CDSSubstitutionData
                                    sdCurr.PreviousData = mdCurrHour
                                    sdCurr.ReplacedData = mdPrevHour

                                    'set availability status based on last hour... using hourly or more specific availability
                                    If _blnUseHourlyAvail = True Then
                                        If blHaveAvailability = True Then
                                            intAvailIndex = _mdaAvail.DateToIndex( _
                                             _mdaRawData.IndexToDate(intCurrIndex))

                                            If intAvailIndex < 0 Then
                                                mdPrevAvail = _mdaAvail.RetrieveByIndex(0)
                                            Else
                                                mdPrevAvail = _mdaAvail.RetrieveByIndex(intAvailIndex)
                                            End If
                                        Else
                                            If _avsAvailSummary.EarliestDataDate > _
                                            _mdaRawData.IndexToDate(intCurrIndex) Then
                                                mdPrevAvail = _avsAvailSummary.GetAvailabilities( _
                                                 _avsAvailSummary.EarliestDataDate, 1).RetrieveByIndex(0)
                                            Else
                                                mdPrevAvail = _avsAvailSummary.GetAvailabilities( _
                                                 _mdaRawData.IndexToDate(intCurrIndex), 1).RetrieveByIndex(0)
                                            End If
                                        End If

                                        If mdPrevAvail IsNot Nothing AndAlso IsNumeric(mdPrevAvail.Value) Then
                                            sdCurr.Availability = CDbl(mdPrevAvail.Value)
                                        Else
                                            sdCurr.Availability = 0.0#
                                        End If
                                    Else
                                        sdCurr.Availability = dblPreviousAvail
                                    End If

                                    If dblAvailabilityOverride.HasValue = True Then
                                        sdCurr.Availability = dblAvailabilityOverride.Value
                                    End If

                                    ' Add-on control adjustments apply only when both the
                                    ' max-controlled series and the control status series are
                                    ' supplied. GetValueOrDefault makes a missing status count as
                                    ' False.
                                    If _mdaMaxControlledValues IsNot Nothing AndAlso _mdaAddOnControlsStatus IsNot Nothing Then
                                        ' An initial maximum-type substitute with no averaged
                                        ' units takes this hour's max controlled value, but only
                                        ' when controls are on and that value is numeric.
                                        If mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValueInitial AndAlso intUnitsAveraged = 0 Then
                                            If GetAddOnControlsStatus(intCurrIndex).GetValueOrDefault() = True Then
                                                Dim mdMaxControlled As CDSMonitorData = _mdaMaxControlledValues.RetrieveByIndex(intCurrIndex)
                                                If mdMaxControlled IsNot Nothing AndAlso IsNumeric(mdMaxControlled.Value) Then
                                                    sdCurr.ReplacedData.Value = mdMaxControlled.Value
                                                    sdCurr.ReplacedData.Tag = CDSReplaceTags.MaxControlledValueInitial
                                                End If
                                            End If
                                        End If
                                        ' For any other replace method, controls that are off
                                        ' replace the value with fuel 0's maximum for this hour
                                        ' and retag it as controls not operating.
                                        If mdPrevHour.ReplaceMethod <> CDSReplaceTags.MaxValue AndAlso _
                                           mdPrevHour.ReplaceMethod <> CDSReplaceTags.MaxValueInitial Then
                                            If GetAddOnControlsStatus(intCurrIndex).GetValueOrDefault() = False Then
                                                'controls off, not an initial sub MOD
                                                sdCurr.ReplacedData.Value = _mdaaFuelMaxes(0).RetrieveByIndex(intCurrIndex).Value
                                                sdCurr.ReplacedData.Tag = CDSReplaceTags.MaxValueAddOnControlsNotOperating
                                            End If
                                        End If
                                    End If

                                    ' Load records the bin actually used, including -1.
                                    sdCurr.Load = intBin
                                    sdCurr.TimeStamp = _mdaRawData.IndexToDate(intCurrIndex)
                                    sdCurr.IsCoFire = blnIsCoFire
                                    sdCurr.FuelID = intReportedFuelID

                                    If intCurrIndex < intTargetIndex + intDataCount AndAlso _
                                    intCurrIndex >= intTargetIndex AndAlso _
                                    sdCurr.PreviousData.IsTagNonReplaceable = False Then
                                        sdaSubbedData.DataCount += 1
                                        sdaSubbedData.StoreByIndex(sdaSubbedData.DataCount - 1, sdCurr)
                                    End If
                                Next

                                ' Lookback segment for NOx. Values come from
                                ' _dblaSubstitutedValues by fuel row and load bin, then go through
                                ' these steps in order: band rebuild, add-on controls retag,
                                ' maximum lookup, the 80-to-90 retag and the below-80 controlled
                                ' check. The order matters because each step reads the tag left by
                                ' the step before it.
                                For intCurrIndex = intStateStartIndex + 1 To _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                                 _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1

                                    'select cases below use bin count
                                    Select Case _intSubRule
                                        ' Chooses the load bin with the same rules as in the
                                        ' initial segment.
                                        Case CDSSubstitutionRules.NonOpBinNOx
                                            intBin = 0 'non-op bin
                                        Case CDSSubstitutionRules.OpBinNOx
                                            mdCurrLoad = _mdaLoadData.RetrieveByIndex(intCurrIndex)
                                            If mdCurrLoad Is Nothing Then mdCurrLoad = New CDSMonitorData
                                            If IsNumeric(mdCurrLoad.Value) = True Then
                                                intBin = CInt(mdCurrLoad.Value)
                                                If intBin < 1 Then
                                                    intBin = -1 'bug in op bin tracking array
                                                ElseIf intBin > _intMaxBinLoad Then
                                                    intBin = -1 'insufficient load provided
                                                Else 'bin is where it should be (1-10, 1-5,ect.)
                                                End If
                                            Else
                                                intBin = -1 'invalid load data
                                            End If
                                        Case Else
                                            mdCurrLoad = _mdaLoadData.RetrieveByIndex(intCurrIndex)
                                            If mdCurrLoad Is Nothing Then mdCurrLoad = New CDSMonitorData
                                            If IsNumeric(mdCurrLoad.Value) = True Then
                                                intBin = CInt(mdCurrLoad.Value)
                                                If intBin < 1 Then
                                                    intBin = 1 'minimum = 1
                                                ElseIf intBin > _intMaxBinLoad Then
                                                    intBin = _intMaxBinLoad 'maximum = max bin load
                                                End If
                                            Else
                                                intBin = _intMaxBinLoad 'return number of bins when load missing
                                            End If

                                    End Select

                                    ' The fuel row is chosen after the bin. OzoneNonOzoneNOx uses
                                    ' the month of the run's last hour, as in the SO2 case.
                                    Select Case _intSubRule
                                        Case CDSSubstitutionRules.OzoneNonOzoneNOx
                                            'ozone non-ozone
                                            If MonthIsOzoneSeason(_mdaRawData.IndexToDate(intEndSubbedDataIndex).Month) = True Then
                                                intFuelID = 0
                                            Else
                                                intFuelID = 1
                                            End If
                                            intReportedFuelID = -1
                                            blnIsCoFire = False
                                        Case CDSSubstitutionRules.CoFireNOx
                                            'find which fuel is being combusted
                                            intFuelID = CInt(FindFuelStatus(intCurrIndex).Value)
                                            intReportedFuelID = intFuelID
                                            blnIsCoFire = False
                                            If intFuelID = CoFiredFuel Then
                                                'cofired
                                                intFuelID = _intDefinedFuelCount
                                                intReportedFuelID = -1
                                                blnIsCoFire = True
                                            ElseIf intFuelID >= 0 AndAlso intFuelID < _intDefinedFuelCount Then
                                                'valid non-cofired fuel designation
                                            Else
                                                'invalid (or none-type) fuel designation
                                                intFuelID = _intDefinedFuelCount
                                                intReportedFuelID = -1
                                            End If
                                        Case CDSSubstitutionRules.NonCoFireNOx
                                            'find which fuel is being combusted
                                            intFuelID = CInt(FindFuelStatus(intCurrIndex).Value)
                                            intReportedFuelID = intFuelID
                                            blnIsCoFire = False
                                            If intFuelID = CoFiredFuel Then
                                                'cofired
                                                blnIsCoFire = True
                                                intFuelID = 0
                                                intReportedFuelID = -1
                                                For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                    If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                    IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        'find the highest
                                                        If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                         CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                            intFuelID = intFuelIndex
                                                        End If
                                                    End If
                                                Next intFuelIndex
                                            ElseIf intFuelID < 0 OrElse intFuelID >= _intDefinedFuelCount Then
                                                'invalid (or none-type) fuel designation
                                                intFuelID = 0
                                                intReportedFuelID = -1
                                                For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                    If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                     IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        'find the highest
                                                        If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                         CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                            intFuelID = intFuelIndex
                                                        End If
                                                    End If
                                                Next intFuelIndex
                                            End If
                                        Case Else
                                            'all other designations -- not specific to a fuel
                                            intFuelID = 0
                                            intReportedFuelID = -1
                                            blnIsCoFire = False
                                    End Select

                                    sdCurr = New CDSSubstitutionData
                                    mdCurrHour = _mdaRawData.RetrieveByIndex(intCurrIndex)
                                    If mdCurrHour Is Nothing Then mdCurrHour = New CDSMonitorData

                                    'set availability status based on last hour... using hourly or more specific availability
                                    If _blnUseHourlyAvail = True Then
                                        ' Availability is looked up for each hour with the same
                                        ' clamps as elsewhere; the override is applied only in
                                        ' this hourly branch.
                                        If blHaveAvailability = True Then
                                            intAvailIndex = _mdaAvail.DateToIndex( _
                                             _mdaRawData.IndexToDate(intCurrIndex))

                                            If intAvailIndex < 0 Then
                                                mdPrevAvail = _mdaAvail.RetrieveByIndex(0)
                                            Else
                                                mdPrevAvail = _mdaAvail.RetrieveByIndex(intAvailIndex)
                                            End If
                                        Else
                                            If _avsAvailSummary.EarliestDataDate > _
                                            _mdaRawData.IndexToDate(intCurrIndex) Then
                                                mdPrevAvail = _avsAvailSummary.GetAvailabilities( _
                                                 _avsAvailSummary.EarliestDataDate, 1).RetrieveByIndex(0)
                                            Else
                                                mdPrevAvail = _avsAvailSummary.GetAvailabilities( _
                                                 _mdaRawData.IndexToDate(intCurrIndex), 1).RetrieveByIndex(0)
                                            End If
                                        End If

                                        If mdPrevAvail IsNot Nothing AndAlso IsNumeric(mdPrevAvail.Value) Then
                                            sdCurr.Availability = CDbl(mdPrevAvail.Value)
                                        Else
                                            sdCurr.Availability = 0.0#
                                        End If

                                        If dblAvailabilityOverride.HasValue = True Then
                                            sdCurr.Availability = dblAvailabilityOverride.Value
                                        End If

                                        'if availability is increased make sure that if we get below 100, 90, 80% that 
                                        'we use the new, higher value rather than the old lower value
                                        If intCurrIndex > intStateStartIndex Then
                                            ' Uses the same band-change test as the SO2 branch,
                                            ' with fixed 95/90/80 limits; NOx has no Hg-style
                                            ' shift.
                                            Dim dblTestVal1 As Double = 95.0#
                                            Dim dblTestVal2 As Double = 90.0#
                                            Dim dblTestVal3 As Double = 80.0#
                                            If sdCurr.Availability >= dblTestVal1 AndAlso dblPreviousAvail < dblTestVal1 Then
                                                dblPreviousAvail = sdCurr.Availability
                                                SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                            ElseIf sdCurr.Availability >= dblTestVal2 AndAlso sdCurr.Availability < dblTestVal1 AndAlso _
                                            (dblPreviousAvail >= dblTestVal1 OrElse dblPreviousAvail < dblTestVal2) Then
                                                dblPreviousAvail = sdCurr.Availability
                                                SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                            ElseIf sdCurr.Availability >= dblTestVal3 AndAlso sdCurr.Availability < dblTestVal2 AndAlso _
                                            (dblPreviousAvail >= dblTestVal2 OrElse dblPreviousAvail < dblTestVal3) Then
                                                dblPreviousAvail = sdCurr.Availability
                                                SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                            ElseIf dblPreviousAvail >= dblTestVal3 AndAlso sdCurr.Availability < dblTestVal3 Then
                                                dblPreviousAvail = sdCurr.Availability
                                                SetSubstitutionArray(dblPreviousAvail, intAvailCount, 9999)
                                            End If
                                        End If
                                    Else
                                        ' Outside hourly mode, the run's availability is reported
                                        ' and no rebuild takes place.
                                        sdCurr.Availability = dblPreviousAvail
                                    End If

                                    mdPrevHour = New CDSMonitorData
                                    ' Bin -1 again uses the run maximum. A valid bin indexes both
                                    ' the fuel row and the bin.
                                    If intBin < 0 Then
                                        mdPrevHour.Value = dblMaxValue
                                        mdPrevHour.Tag = CDSReplaceTags.MaxValue
                                    Else
                                        mdPrevHour.Value = _dblaSubstitutedValues(intFuelID)(intBin)
                                        mdPrevHour.Tag = _intaSubstitutedMODs(intFuelID)(intBin)

                                        'If the value we are about to report is the max in the lookback period and there isn't
                                        'any data in this load bin for this fuel during the lookback period, report which
                                        'higher load bin supplied the value.
                                        Try
                                            ' Diagnostic only. When a lookback-maximum value came
                                            ' from a bin with no averaged data, the first higher
                                            ' bin with data is reported. The search starts at
                                            ' intBin itself, whose count is 0 here, so any bin
                                            ' found lies above it. Example: bin 3 is empty and
                                            ' bins 4 and 5 have data, so bin 4 is reported. Any
                                            ' exception inside this block is caught and ignored,
                                            ' and the value is kept either way.
                                            If mdPrevHour.Tag = CInt(CDSReplaceTags.LookBackMax) AndAlso _
                                            _intaDataToAvgCount(intFuelID)(intBin) = 0 Then
                                                Dim check As Integer
                                                Dim intFoundBin As Integer = 0
                                                For check = intBin To _intMaxBinLoad
                                                    If _intaDataToAvgCount(intFuelID)(check) > 0 Then
                                                        'found one at a higher load bin
                                                        intFoundBin = check
                                                        Exit For
                                                    End If
                                                Next
                                                ' A found bin of 0 means no higher bin had data, and
                                                ' no message is raised.
                                                If intFoundBin <> 0 Then
                                                    'the max value was set using data from bin intFoundBin

                                                    Dim dtmCurrIndexDateTime As DateTime = _mdaaFuelMaxes(intFuelID).IndexToDate(intCurrIndex)
                                                    Dim dtmStartBlockDateTime As DateTime = _mdaaFuelMaxes(intFuelID).IndexToDate(_sbaStatusBlocks(intCurrBlockIndex).intStartIndex)
                                                    ' When the block has no lookback start, meaning a
                                                    ' negative index, the date keeps its default
                                                    ' DateTime value and is printed as that default.
                                                    Dim dtmStartLookbackDateTime As DateTime = Nothing
                                                    If _sbaStatusBlocks(intCurrBlockIndex).intStartIndexOfLookbackPeriod >= 0 Then
                                                        dtmStartLookbackDateTime = _mdaaFuelMaxes(intFuelID).IndexToDate(_sbaStatusBlocks(intCurrBlockIndex).intStartIndexOfLookbackPeriod)
                                                    End If
                                                    ' The summary text names the rule and the hour; the
                                                    ' details text adds the availability, the block
                                                    ' start and size, and both bins.
                                                    Dim strDateTime As String = String.Format("{0} data substitution for {1:yyyy/MM/dd} hour {1:HH}:", Me._intSubRule.ToString, dtmCurrIndexDateTime)
                                                    Dim strDiagnosticText As String = String.Format("Reporting MODC 10 (max in lookback period) because no valid values were found for load bin {0} in the lookback period. Reporting the max value from the next higher load bin with valid data (bin {1}).", intBin, intFoundBin)
                                                    Dim strDiagnosticDetails As String = String.Format("PMA={0}, start of missing data block={1:yyyy/MM/dd HH:00}, missing data block size={2} hours, start of lookback period for missing data block={3:yyyy/MM/dd HH:00}. Load bin {4}. Load bin {5} is the next higher bin with valid data", dblPreviousAvail, dtmStartBlockDateTime, _sbaStatusBlocks(intCurrBlockIndex).intBlockSize, dtmStartLookbackDateTime, intBin, intFoundBin)
                                                    ' The flag only chooses the message type of the
                                                    ' summary line; the details line is always
                                                    ' informational.
                                                    If blnDisplayMODC10MsgToUser = True Then
                                                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.InformationDisplayToUser, "SubSummary: GetSubstitutedValues", _
                                                        "CDS-S092", strDateTime & " " & strDiagnosticText)
                                                    Else
                                                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Information, "SubSummary: GetSubstitutedValues", _
                                                        "CDS-S092", strDateTime & " " & strDiagnosticText)
                                                    End If
                                                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Information, "SubSummary: GetSubstitutedValues", _
                                                       "CDS-S093", strDateTime & " " & strDiagnosticDetails)
                                                End If
                                            End If
                                        Catch ex As Exception

                                        End Try
                                    End If

                                    ' Non-maximum methods with controls off are retagged first, so
                                    ' the maximum lookup just below also replaces their value with
                                    ' a fuel maximum.
                                    If mdPrevHour.ReplaceMethod <> CDSReplaceTags.MaxValue AndAlso _
                                       mdPrevHour.ReplaceMethod <> CDSReplaceTags.MaxValueInitial Then

                                        If _mdaMaxControlledValues IsNot Nothing AndAlso _mdaAddOnControlsStatus IsNot Nothing Then
                                            If GetAddOnControlsStatus(intCurrIndex).GetValueOrDefault() = False Then
                                                'controls off, not an initial sub MOD
                                                mdPrevHour.Tag = CDSReplaceTags.MaxValueAddOnControlsNotOperating
                                            End If
                                        End If

                                    End If

                                    ' Maximum-type tags, including the controls-not-operating tag
                                    ' from the step above, take this hour's fuel maximum, or 9999
                                    ' when it is not numeric. The tag is not changed here.
                                    If mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValue OrElse _
                                    mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValueInitial OrElse _
                                    mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValueAddOnControlsNotOperating Then
                                        ' OzoneNonOzoneNOx always reads fuel 0's maximum,
                                        ' regardless of which row supplied the value.
                                        If _intSubRule = CDSSubstitutionRules.OzoneNonOzoneNOx Then
                                            'handled differently ...
                                            mdCurrAvail = _mdaaFuelMaxes(0).RetrieveByIndex(intCurrIndex)
                                            If IsNumeric(mdCurrAvail.Value) = True Then
                                                mdPrevHour.Value = CDbl(mdCurrAvail.Value)
                                            Else
                                                mdPrevHour.Value = 9999
                                            End If
                                        Else
                                            ' If the fuel index is _intDefinedFuelCount or more,
                                            ' it is remapped to the highest-maximum fuel, as in
                                            ' the other segments.
                                            If intFuelID >= _intDefinedFuelCount Then
                                                intFuelID = 0
                                                For intFuelIndex = 1 To _intDefinedFuelCount - 1
                                                    If IsNumeric(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) AndAlso _
                                                     IsNumeric(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                        'find the highest
                                                        If CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex).Value) >= _
                                                         CDbl(_mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex).Value) Then
                                                            intFuelID = intFuelIndex
                                                        End If
                                                    End If
                                                Next intFuelIndex
                                            End If
                                            mdCurrAvail = _mdaaFuelMaxes(intFuelID).RetrieveByIndex(intCurrIndex)
                                            If IsNumeric(mdCurrAvail.Value) = True Then
                                                mdPrevHour.Value = CDbl(mdCurrAvail.Value)
                                            Else
                                                mdPrevHour.Value = 9999
                                            End If
                                        End If
                                    End If

                                    'Re-code the look back max as a MODC22 (Lookback Max * 1.25) depending on the Add-on controls status.
                                    If mdPrevHour.ReplaceMethod = CDSReplaceTags.LookBackMax AndAlso sdCurr.Availability >= 80 AndAlso sdCurr.Availability < 90 Then
                                        If _mdaMaxControlledValues IsNot Nothing AndAlso _mdaAddOnControlsStatus IsNot Nothing Then
                                            If GetAddOnControlsStatus(intCurrIndex).GetValueOrDefault() = True Then
                                                mdPrevHour.Tag = CDSReplaceTags.LookBackMaxControlledOff
                                            End If
                                        End If
                                    End If

                                    'For availabilty < 80%, if control occured and it was off in this hour,
                                    'determine if the Max value controlled should be used instead of the above 
                                    'substitite value.
                                    If mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValue AndAlso sdCurr.Availability < 80 Then
                                        If _mdaMaxControlledValues IsNot Nothing AndAlso _mdaAddOnControlsStatus IsNot Nothing Then
                                            If GetAddOnControlsStatus(intCurrIndex).GetValueOrDefault() = True Then
                                                mdCurrAvail = _mdaMaxControlledValues.RetrieveByIndex(intCurrIndex)
                                                If mdCurrAvail IsNot Nothing AndAlso IsNumeric(mdCurrAvail.Value) = True Then
                                                    'mdCurrAvail is the MaxControlledValue
                                                    'caculated what to report for MODC22
                                                    Dim cdsProcessLookback As New CDSSubtitutionSummary(_intSubRule, _dtmCertDate, _avsAvailSummary, _intMaxBinLoad, _blnUseHourlyAvail)
                                                    cdsProcessLookback.AddDataWithAddonControlStatus(_mdaRawData, _mdaaFuelMaxes(0), _mdaLoadData, _mdaMaxControlledValues, _mdaAddOnControlsStatus)

                                                    Dim sdaProcessedDataArray2 As CDSSubstitutionDataArray = cdsProcessLookback.GetSubstitutedValuesCore(_mdaRawData.IndexToDate(intCurrIndex), 1, False, 80)
                                                    Dim sdProcessedDataPoint As CDSSubstitutionData = sdaProcessedDataArray2.RetrieveByIndex(0)
                                                    ' The nested result is used only if it exists and is
                                                    ' tagged as a lookback maximum; otherwise the plain
                                                    ' maximum stays.
                                                    If sdProcessedDataPoint IsNot Nothing AndAlso _
                                                    (sdProcessedDataPoint.ReplacedData.ReplaceMethod = CDSReplaceTags.LookBackMax OrElse _
                                                    sdProcessedDataPoint.ReplacedData.ReplaceMethod = CDSReplaceTags.LookBackMaxControlled_ImplementedAsLookbackMax) Then
                                                        If IsNumeric(sdProcessedDataPoint.ReplacedData.Value) AndAlso IsNumeric(mdPrevHour.Value) Then
                                                            Dim dblMaxNotControlledValue As Double = CDbl(mdPrevHour.Value)
                                                            ' Example: with a current maximum of 500 and a
                                                            ' lookback value of 200, the scaled value is 250. A
                                                            ' max controlled value of 300 is at least 250, so
                                                            ' 300 is used with MaxControlledValue; with 240, the
                                                            ' 250 is used with LookBackMaxTimes125. If either
                                                            ' candidate is not below 500, the maximum stays. In
                                                            ' effect, the larger candidate is chosen when both
                                                            ' are below the maximum.
                                                            Dim dblMaxValueFor22 As Double = CDbl(sdProcessedDataPoint.ReplacedData.Value) * 1.25
                                                            Dim dblMaxValueControlled As Double = CDbl(mdCurrAvail.Value)
                                                            If dblMaxValueControlled < dblMaxNotControlledValue AndAlso dblMaxValueFor22 < dblMaxNotControlledValue Then
                                                                If dblMaxValueControlled >= dblMaxValueFor22 Then
                                                                    'use MODC19 and the Max Value controlled for the value to replace with for availability < 80% 
                                                                    'while maintaining the lower of the values required by the regulation.
                                                                    mdPrevHour.Value = dblMaxValueControlled
                                                                    mdPrevHour.Tag = CDSReplaceTags.MaxControlledValue
                                                                Else
                                                                    'use MODC20 and the Max Value for MODC22 for the value to replace with for availability < 80% 
                                                                    'while maintaining the lower of the values required by the regulation.
                                                                    mdPrevHour.Value = dblMaxValueFor22
                                                                    mdPrevHour.Tag = CDSReplaceTags.LookBackMaxTimes125
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    'set the substuted value
                                    sdCurr.PreviousData = mdCurrHour
                                    ' The entry is built only after all adjustments, so it carries
                                    ' the final value and tag.
                                    sdCurr.ReplacedData = mdPrevHour
                                    sdCurr.Load = intBin
                                    sdCurr.TimeStamp = _mdaRawData.IndexToDate(intCurrIndex)
                                    sdCurr.IsCoFire = blnIsCoFire
                                    sdCurr.FuelID = intReportedFuelID

                                    ' Uses the same window and replaceability filter as the other
                                    ' segments.
                                    If intCurrIndex < intTargetIndex + intDataCount AndAlso _
                                    intCurrIndex >= intTargetIndex AndAlso _
                                    sdCurr.PreviousData.IsTagNonReplaceable = False Then
                                        sdaSubbedData.DataCount += 1
                                        sdaSubbedData.StoreByIndex(sdaSubbedData.DataCount - 1, sdCurr)
                                    End If
                                Next
                        End Select

                    End If
                    intCurrBlockIndex += 1
                Loop
            ' Fuel rules. With raw data the status blocks are walked once; without it, each
            ' defined fuel is processed with its own status blocks and maxima. Only blocks that
            ' end inside the window are visited, so a block running past the last requested hour
            ' is skipped entirely.
            Case CDSSubstitutionRules.OpBinFuel, CDSSubstitutionRules.NonOpBinFuel, CDSSubstitutionRules.StandardFuel, CDSSubstitutionRules.OzoneOnlyFuel
                If blnUseRawData = True Then
                    intCurrBlockIndex = FindStatusBlockIndex(intTargetIndex)
                    Do While intCurrBlockIndex < _sbaStatusBlocks.Length AndAlso _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                    _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1 <= intTargetIndex + intDataCount - 1
                        ' Here the run bounds only set the averaging end. Availability is not
                        ' read: each invalid block rebuilds the arrays with availability 0.0 and a
                        ' count of 25.
                        If _sbaStatusBlocks(intCurrBlockIndex).intValidity = CDSValidityTags.Invalid Then
                            intEndInvalidBlock = FindLastInvalidBlockAfter(intCurrBlockIndex)
                            intEndSubbedDataIndex = _sbaStatusBlocks(intEndInvalidBlock).intStartIndex + _
                            _sbaStatusBlocks(intEndInvalidBlock).intBlockSize - 1
                            intStartInvalidBlock = FindFirstInvalidBlockBefore(intCurrBlockIndex)

                            ' Averaging ends at the hour before the run, clamped to 0 as in the
                            ' gas branch. The raw path passes -1 as the fuel argument.
                            If _sbaStatusBlocks(intStartInvalidBlock).intStartIndex <= 0 Then
                                intUnitsAveraged = SetDataToAverage(0, -1)
                            Else
                                intUnitsAveraged = SetDataToAverage( _
                                 _sbaStatusBlocks(intStartInvalidBlock).intStartIndex - 1, -1)
                            End If

                            'start populating the Substitution array

                            'populate the substiution arrray
                            SetSubstitutionArray(0.0#, 25, 9999)

                            'set the values to the lookback period output
                            For intCurrIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex To _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                             _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1

                                'select cases below use bin count
                                Select Case _intSubRule
                                    ' Chooses the load bin exactly as in the NOx branch, including
                                    ' -1 for an out-of-range OpBinFuel load.
                                    Case CDSSubstitutionRules.NonOpBinFuel
                                        intBin = 0 'non-op bin
                                    Case CDSSubstitutionRules.OpBinFuel
                                        mdCurrLoad = _mdaLoadData.RetrieveByIndex(intCurrIndex)
                                        If mdCurrLoad Is Nothing Then mdCurrLoad = New CDSMonitorData
                                        If IsNumeric(mdCurrLoad.Value) = True Then
                                            intBin = CInt(mdCurrLoad.Value)
                                            If intBin < 1 Then
                                                intBin = -1 'bug in op bin tracking array
                                            ElseIf intBin > _intMaxBinLoad Then
                                                intBin = -1 'insufficient load provided
                                            Else 'bin is where it should be (1-10, 1-5,ect.)
                                            End If
                                        Else
                                            intBin = -1 'invalid load data
                                        End If
                                    Case Else
                                        mdCurrLoad = _mdaLoadData.RetrieveByIndex(intCurrIndex)
                                        If mdCurrLoad Is Nothing Then mdCurrLoad = New CDSMonitorData
                                        If IsNumeric(mdCurrLoad.Value) = True Then
                                            intBin = CInt(mdCurrLoad.Value)
                                            If intBin < 1 Then
                                                intBin = 1 'minimum = 1
                                            ElseIf intBin > _intMaxBinLoad Then
                                                intBin = _intMaxBinLoad 'maximum = max bin load
                                            End If
                                        Else
                                            intBin = _intMaxBinLoad 'return number of bins when load missing
                                        End If

                                End Select

                                'for the fuels
                                mdCurrAvail = FindFuelStatus(intCurrIndex)
                                ' Fuel status picks the array row. Cofired gives row 1, any other
                                ' numeric status gives row 0, and a non-numeric status gives row
                                ' 1. The same row sets IsCoFire below.
                                If IsNumeric(mdCurrAvail.Value) = True Then
                                    If CInt(mdCurrAvail.Value) = CoFiredFuel Then
                                        intFuelIndex = 1
                                    Else
                                        intFuelIndex = 0
                                    End If
                                Else
                                    intFuelIndex = 1
                                End If

                                'set up the current monitor data point
                                'if it's raw data, don't have the exact value (when simulated)
                                mdCurrHour = _mdaRawData.RetrieveByIndex(intCurrIndex)
                                ' A missing raw hour becomes an empty point, so the store test can
                                ' read its tag.
                                If mdCurrHour Is Nothing Then mdCurrHour = New CDSMonitorData

                                'set up the substitute monitor data point
                                mdPrevHour = New CDSMonitorData
                                ' Bin -1 takes dblMaxValue with a MaxValue tag. Maximum-type
                                ' methods then read fuel 0's maximum for this hour, or 9999.
                                If intBin < 0 Then
                                    mdPrevHour.Value = dblMaxValue
                                    mdPrevHour.Tag = CDSReplaceTags.MaxValue
                                Else
                                    mdPrevHour.Value = _dblaSubstitutedValues(intFuelIndex)(intBin)
                                    mdPrevHour.Tag = _intaSubstitutedMODs(intFuelIndex)(intBin)
                                End If

                                If mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValue OrElse _
                                mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValueInitial Then
                                    mdCurrAvail = _mdaaFuelMaxes(0).RetrieveByIndex(intCurrIndex)
                                    If IsNumeric(mdCurrAvail.Value) = True Then
                                        mdPrevHour.Value = CDbl(mdCurrAvail.Value)
                                    Else
                                        mdPrevHour.Value = 9999
                                    End If
                                End If

                                'set the substuted value
                                sdCurr = New CDSSubstitutionData
                                sdCurr.PreviousData = mdCurrHour
                                sdCurr.ReplacedData = mdPrevHour
                                sdCurr.TimeStamp = _mdaRawData.IndexToDate(intCurrIndex)
                                sdCurr.Load = intBin
                                ' The raw path reports no specific fuel.
                                sdCurr.FuelID = -1

                                If intFuelIndex = 0 Then
                                    'non cofired fuel
                                    sdCurr.IsCoFire = False
                                Else
                                    sdCurr.IsCoFire = True
                                End If

                                ' Same window and replaceability filter as the other branches.
                                If intCurrIndex < intTargetIndex + intDataCount AndAlso _
                                intCurrIndex >= intTargetIndex AndAlso _
                                sdCurr.PreviousData.IsTagNonReplaceable = False Then
                                    sdaSubbedData.DataCount += 1
                                    sdaSubbedData.StoreByIndex(sdaSubbedData.DataCount - 1, sdCurr)
                                End If
                            Next
                        End If
                        intCurrBlockIndex += 1
                    Loop

                Else

                    ' Per-fuel path. The maximum, the status blocks and the data all come from the
                    ' fuel being processed, and entries from every fuel are appended to one array.
                    For intFuelIndex = 0 To _intDefinedFuelCount - 1
                        'set cofire max for specific fuel...
                        If _mdaaFuelMaxes IsNot Nothing AndAlso intFuelIndex < _mdaaFuelMaxes.Length Then
                            ' dblMaxValue is this fuel's maximum at the window's first hour. It is
                            ' used for bin -1 and passed to SetSubstitutionArray. If the maxima
                            ' array is missing or shorter than the fuel count, the value from
                            ' earlier is kept.
                            dblMaxValue = CDbl(_mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intTargetIndex).Value)
                        End If

                        ' The status blocks are rebuilt for this fuel before the block search, so
                        ' the search sees this fuel's blocks.
                        RecalculateStatusBlocks(intFuelIndex)
                        intCurrBlockIndex = FindStatusBlockIndex(intTargetIndex)
                        Do While intCurrBlockIndex < _sbaStatusBlocks.Length AndAlso _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                        _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1 <= intTargetIndex + intDataCount - 1
                            If _sbaStatusBlocks(intCurrBlockIndex).intValidity = CDSValidityTags.Invalid Then
                                intEndInvalidBlock = FindLastInvalidBlockAfter(intCurrBlockIndex)
                                intEndSubbedDataIndex = _sbaStatusBlocks(intEndInvalidBlock).intStartIndex + _
                                _sbaStatusBlocks(intEndInvalidBlock).intBlockSize - 1
                                intStartInvalidBlock = FindFirstInvalidBlockBefore(intCurrBlockIndex)

                                ' Averaging runs up to the hour before the run, with this fuel's
                                ' index. The arrays are then rebuilt with availability 0.0, the
                                ' count 25 and this fuel's maximum.
                                If _sbaStatusBlocks(intStartInvalidBlock).intStartIndex <= 0 Then
                                    intUnitsAveraged = SetDataToAverage(0, intFuelIndex)
                                Else
                                    intUnitsAveraged = SetDataToAverage( _
                                     _sbaStatusBlocks(intStartInvalidBlock).intStartIndex - 1, intFuelIndex)
                                End If

                                'start populating the Substitution array
                                'populate the substiution arrray
                                SetSubstitutionArray(0.0#, 25, dblMaxValue)

                                'set the values to the lookback period output
                                For intCurrIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex To _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                                 _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1

                                    'select cases below use bin count
                                    Select Case _intSubRule
                                        ' Chooses the load bin with the same rules as the raw
                                        ' path.
                                        Case CDSSubstitutionRules.NonOpBinFuel
                                            intBin = 0 'non-op bin
                                        Case CDSSubstitutionRules.OpBinFuel
                                            mdCurrLoad = _mdaLoadData.RetrieveByIndex(intCurrIndex)
                                            If mdCurrLoad Is Nothing Then mdCurrLoad = New CDSMonitorData
                                            If IsNumeric(mdCurrLoad.Value) = True Then
                                                intBin = CInt(mdCurrLoad.Value)
                                                If intBin < 1 Then
                                                    intBin = -1 'bug in op bin tracking array
                                                ElseIf intBin > _intMaxBinLoad Then
                                                    intBin = -1 'insufficient load provided
                                                Else 'bin is where it should be (1-10, 1-5,ect.)
                                                End If
                                            Else
                                                intBin = -1 'invalid load data
                                            End If
                                        Case Else
                                            mdCurrLoad = _mdaLoadData.RetrieveByIndex(intCurrIndex)
                                            If mdCurrLoad Is Nothing Then mdCurrLoad = New CDSMonitorData
                                            If IsNumeric(mdCurrLoad.Value) = True Then
                                                intBin = CInt(mdCurrLoad.Value)
                                                If intBin < 1 Then
                                                    intBin = 1 'minimum = 1
                                                ElseIf intBin > _intMaxBinLoad Then
                                                    intBin = _intMaxBinLoad 'maximum = max bin load
                                                End If
                                            Else
                                                intBin = _intMaxBinLoad 'return number of bins when load missing
                                            End If
                                    End Select

                                    'for the fuels
                                    mdCurrAvail = FindFuelStatus(intCurrIndex)
                                    ' Chooses the row the same way as the raw path. intFuelID is
                                    ' the array row, while intFuelIndex remains the fuel being
                                    ' processed.
                                    If IsNumeric(mdCurrAvail.Value) = True Then
                                        If CInt(mdCurrAvail.Value) = CoFiredFuel Then
                                            intFuelID = 1
                                        Else
                                            intFuelID = 0
                                        End If
                                    Else
                                        intFuelID = 1
                                    End If

                                    'set up the current monitor data point
                                    'if it's raw data, don't have the exact value (when simulated)
                                    mdCurrHour = _mdaaFuelData(intFuelIndex).RetrieveByIndex(intCurrIndex)
                                    If mdCurrHour Is Nothing Then mdCurrHour = New CDSMonitorData

                                    'set up the substitute monitor data point
                                    mdPrevHour = New CDSMonitorData
                                    If intBin < 0 Then
                                        mdPrevHour.Value = dblMaxValue
                                        mdPrevHour.Tag = CDSReplaceTags.MaxValue
                                    Else
                                        mdPrevHour.Value = _dblaSubstitutedValues(intFuelID)(intBin)
                                        mdPrevHour.Tag = _intaSubstitutedMODs(intFuelID)(intBin)
                                    End If

                                    If mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValue OrElse _
                                    mdPrevHour.ReplaceMethod = CDSReplaceTags.MaxValueInitial Then
                                        ' Maximum-type methods read this fuel's own maximum, not
                                        ' the first fuel's.
                                        mdCurrAvail = _mdaaFuelMaxes(intFuelIndex).RetrieveByIndex(intCurrIndex)
                                        If IsNumeric(mdCurrAvail.Value) = True Then
                                            mdPrevHour.Value = CDbl(mdCurrAvail.Value)
                                        Else
                                            mdPrevHour.Value = 9999
                                        End If
                                    End If

                                    'set the substuted value
                                    sdCurr = New CDSSubstitutionData
                                    sdCurr.PreviousData = mdCurrHour
                                    sdCurr.ReplacedData = mdPrevHour
                                    sdCurr.TimeStamp = _mdaaFuelData(intFuelIndex).IndexToDate(intCurrIndex)
                                    sdCurr.Load = intBin
                                    ' FuelID reports the fuel being processed, whereas the raw
                                    ' path reports -1.
                                    sdCurr.FuelID = intFuelIndex

                                    If intFuelID = 0 Then
                                        'non cofired fuel
                                        sdCurr.IsCoFire = False
                                    Else
                                        sdCurr.IsCoFire = True
                                    End If

                                    If intCurrIndex < intTargetIndex + intDataCount AndAlso _
                                    intCurrIndex >= intTargetIndex AndAlso _
                                    sdCurr.PreviousData.IsTagNonReplaceable = False Then
                                        sdaSubbedData.DataCount += 1
                                        sdaSubbedData.StoreByIndex(sdaSubbedData.DataCount - 1, sdCurr)
                                    End If
                                Next
                            End If
                            intCurrBlockIndex += 1
                        Loop

                    Next

                    ' Entries were appended fuel by fuel, so the array is sorted once after every
                    ' fuel is done.
                    sdaSubbedData.Sort()
                End If
            Case CDSSubstitutionRules.ReplaceWithMax
                'Check the substitute data statistics info to see if an hour is invalid
                'the beforeAfterAverage is derived from before and after values if they contain 
                'values, otherwise it is drived from the fuel max, for the sake of this process the
                'fuel max function is exactly like the before after average in operation.
                'this process handles data of variable time periods as well as invalid data blocks 
                'that don't have and information (it doesn't look for the previous data point, it just
                'uses the current one.
                intCurrBlockIndex = FindStatusBlockIndex(intTargetIndex)
                ' Only blocks that end inside the window are visited. No availability, bin or fuel
                ' decision is made on this path.
                Do While intCurrBlockIndex < _sbaStatusBlocks.Length AndAlso _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1 <= intTargetIndex + intDataCount - 1
                    If _sbaStatusBlocks(intCurrBlockIndex).intValidity = CDSValidityTags.Invalid Then
                        'invalid, replace with the max value
                        For intCurrIndex = _sbaStatusBlocks(intCurrBlockIndex).intStartIndex To _sbaStatusBlocks(intCurrBlockIndex).intStartIndex + _
                         _sbaStatusBlocks(intCurrBlockIndex).intBlockSize - 1

                            'access the missing stat
                            mdCurrHour = _mdaRawData.RetrieveByIndex(intCurrIndex)
                            If mdCurrHour Is Nothing Then mdCurrHour = New CDSMonitorData

                            'create a substituted value
                            mdPrevHour = New CDSMonitorData
                            ' Each invalid hour takes fuel 0's maximum for that hour, or 9999 when
                            ' it is not numeric, and is always tagged MaxValue. Load, fuel, cofire
                            ' and availability are not assigned on the entry.
                            If IsNumeric(_mdaaFuelMaxes(0).RetrieveByIndex(intCurrIndex).Value) Then
                                mdPrevHour.Value = CDbl(_mdaaFuelMaxes(0).RetrieveByIndex(intCurrIndex).Value)
                            Else
                                mdPrevHour.Value = 9999
                            End If
                            mdPrevHour.Tag = CDSReplaceTags.MaxValue

                            sdCurr = New CDSSubstitutionData
                            sdCurr.PreviousData = mdCurrHour
                            sdCurr.ReplacedData = mdPrevHour
                            sdCurr.TimeStamp = _mdaRawData.IndexToDate(intCurrIndex)

                            ' Uses the same window and replaceability filter as the other
                            ' branches.
                            If intCurrIndex < intTargetIndex + intDataCount AndAlso _
                            intCurrIndex >= intTargetIndex AndAlso _
                            sdCurr.PreviousData.IsTagNonReplaceable = False Then
                                sdaSubbedData.DataCount += 1
                                sdaSubbedData.StoreByIndex(sdaSubbedData.DataCount - 1, sdCurr)
                            End If
                        Next
                    End If
                    intCurrBlockIndex += 1
                Loop


        End Select

        ' Rules not listed in any case produce no entries, so such a rule returns the empty array
        ' after the checks and warnings above.
        Return sdaSubbedData

    End Function

#End Region

End Class
