' Gathers the historical hourly values used for substitute-data averaging. SetDataToAverage starts
' at a target hour and walks backward through the status blocks, reading only blocks marked as
' good data, and files each value into a jagged array indexed by fuel slot, load bin and sample.
' The substitution rule in _intSubRule selects one of three families (SO2/O2/Hg, NOx, and fuel),
' which decides how many fuel slots exist, how each hour's slot and bin are chosen, and how many
' hours must be gathered before the walk stops. The walk also ends at the look-back limit or when
' no earlier block remains. Results stay in the shared fields _dblaDataToAverage and
' _intaDataToAvgCount, each populated bin sorted ascending, so _sbaStatusBlocks and the raw, load,
' fuel-status and fuel-max series must be in place before the call.
Option Strict On
Option Explicit On

Imports System.Math

Partial Public Class CDSSubtitutionSummary

    ''' <summary>
    ''' Returns the number of values stored across all slots and bins, and 0 for a rule outside the
    ''' three families, since the arrays are then left untouched. intFuelIndex is read only by the
    ''' fuel family and only when UseRawDataSetup() is False, where it must be a valid index into
    ''' _mdaaFuelData.
    ''' </summary>
    Private Function SetDataToAverage(ByVal intTargetIndex As Integer, Optional ByVal intFuelIndex As Integer = -1) As Integer
        ' A negative target is clamped to the first hour rather than rejected.
        If intTargetIndex < 0 Then intTargetIndex = 0

        Dim intI As Integer
        Dim intJ As Integer
        Dim intK As Integer
        Dim intL As Integer

        Dim intM As Integer
        Dim intN As Integer

        Dim intBin As Integer
        Dim intFuel As Integer

        Dim dtmTargetDate As Date

        ' bolReadyToLeave ends the whole backward walk; bolReadyToLeave_Block ends only the scan
        ' of the current block, so the outer loop can step to the previous block.
        Dim bolReadyToLeave As Boolean
        Dim bolReadyToLeave_Block As Boolean

        Dim mdCurrent As CDSMonitorData
        Dim mdaCurrent As CDSMonitorDataArray

        ' bolIsOzone is the season of the target hour and stays fixed for the call;
        ' bolTargetIsOzone is recomputed for every good block from that block's first hour.
        Dim bolIsOzone As Boolean
        Dim bolTargetIsOzone As Boolean

        Dim intBlockIndex As Integer
        Dim intDataIndex As Integer
        ' intCurrentDataIndex is the offset inside the current block; intDataIndex is the absolute
        ' index, start plus offset, recomputed after every step back.
        Dim intCurrentDataIndex As Integer

        ' intUnitsAveraged counts every stored value and is the return value; intTotalDataUsed
        ' counts only hours toward the stopping quota, and intTotalCoFiredDataUsed holds the
        ' separate co-fired quota of the fuel family.
        Dim intUnitsAveraged As Integer
        Dim intTotalDataUsed As Integer
        Dim intTotalCoFiredDataUsed As Integer

        ' Only the month of this date is used, to decide the target's ozone season; it is read
        ' from the raw series or from the first fuel series.
        If UseRawDataSetup() Then
            dtmTargetDate = _mdaRawData.IndexToDate(intTargetIndex)
        Else
            dtmTargetDate = _mdaaFuelData(0).IndexToDate(intTargetIndex)
        End If

        bolIsOzone = MonthIsOzoneSeason(dtmTargetDate.Month)

        ' Each family below rebuilds both shared arrays from scratch, so nothing from an earlier
        ' call survives.
        Select Case _intSubRule
            Case CDSDefs.CDSSubstitutionRules.StandardSO2, CDSDefs.CDSSubstitutionRules.StandardO2, _
                 CDSDefs.CDSSubstitutionRules.CoFireSO2, CDSDefs.CDSSubstitutionRules.NonCoFireSO2, CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, _
                 CDSDefs.CDSSubstitutionRules.COFireO2, CDSDefs.CDSSubstitutionRules.NonCoFireO2, CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2, _
                 CDSDefs.CDSSubstitutionRules.StandardHg

                ' intN is the highest fuel-slot index for the SO2/O2/Hg rules.
                Select Case _intSubRule
                    Case CDSDefs.CDSSubstitutionRules.StandardSO2, CDSDefs.CDSSubstitutionRules.StandardO2, CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, _
                         CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, _
                         CDSDefs.CDSSubstitutionRules.StandardHg

                        ' Standard and ozone-only rules keep everything in slot 0.
                        intN = 0

                    Case CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2
                        ' Ozone/non-ozone rules use slot 0 for ozone-season hours and slot 1 for
                        ' the rest.
                        intN = 1

                    Case CDSDefs.CDSSubstitutionRules.CoFireSO2, CDSDefs.CDSSubstitutionRules.COFireO2
                        ' Co-fire rules get one slot per defined fuel plus an extra slot at index
                        ' _intDefinedFuelCount for co-fired or unrecognised hours; with 2 fuels,
                        ' slots 0 to 2.
                        intN = _intDefinedFuelCount

                    Case CDSDefs.CDSSubstitutionRules.NonCoFireSO2, CDSDefs.CDSSubstitutionRules.NonCoFireO2
                        ' Non-co-fire rules get one slot per defined fuel; the clamp keeps slot 0
                        ' when no fuels are defined.
                        intN = _intDefinedFuelCount - 1

                        If intN < 0 Then intN = 0

                End Select

                ' This family does no load binning, so each slot holds a single bin at index 0.
                ReDim _dblaDataToAverage(intN)
                ReDim _intaDataToAvgCount(intN)

                For intK = 0 To intN
                    ' Each bin starts as a one-element placeholder with count 0; after k samples
                    ' its length is k, so the length is always the larger of the count and 1.
                    ReDim _dblaDataToAverage(intK)(0)
                    ReDim _intaDataToAvgCount(intK)(0)

                    _intaDataToAvgCount(intK)(0) = 0
                Next

                intTotalDataUsed = 0
                intUnitsAveraged = 0

                bolReadyToLeave = False
                ' intDataIndex ends up equal to intTargetIndex, so the target hour itself is the
                ' first candidate. With a target of 500 in a block starting at 480, the offset is
                ' 20 and the scan visits 500, 499 and so on down to 480.
                intBlockIndex = FindStatusBlockIndex(intTargetIndex)
                intCurrentDataIndex = intTargetIndex - _sbaStatusBlocks(intBlockIndex).intStartIndex
                intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex

                While bolReadyToLeave = False
                    ' Blocks that are not good data are skipped without reading; their hours are
                    ' neither stored nor counted, but they still use up look-back distance.
                    If _sbaStatusBlocks(intBlockIndex).intValidity = CDSStatusBlockData.CDSBlockValidityStatus.GoodData Then

                        ' The season of the whole block comes from its first hour, so a block that
                        ' crosses a month boundary is classed by its starting month.
                        dtmTargetDate = _mdaRawData.IndexToDate(_sbaStatusBlocks(intBlockIndex).intStartIndex)
                        bolTargetIsOzone = MonthIsOzoneSeason(dtmTargetDate.Month)

                        bolReadyToLeave_Block = False

                        While bolReadyToLeave_Block = False

                            ' Chooses the fuel slot for the current hour.
                            Select Case _intSubRule
                                Case CDSDefs.CDSSubstitutionRules.StandardSO2, CDSDefs.CDSSubstitutionRules.StandardO2, CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, _
                                     CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, _
                                     CDSDefs.CDSSubstitutionRules.StandardHg

                                    intFuel = 0

                                Case CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2

                                    If bolTargetIsOzone = True Then
                                        intFuel = 0
                                    Else
                                        intFuel = 1
                                    End If

                                Case CDSDefs.CDSSubstitutionRules.CoFireSO2, CDSDefs.CDSSubstitutionRules.CoFireO2

                                    ' The fuel status is converted with CInt, so it must be
                                    ' numeric. The co-fired marker and any status outside 0 to
                                    ' _intDefinedFuelCount-1 go to the extra slot; with 2 fuels,
                                    ' status 1 gives slot 1, and the co-fired marker or status 5
                                    ' gives slot 2.
                                    intFuel = CInt(FindFuelStatus(intDataIndex).Value)

                                    If intFuel = CoFiredFuel Then
                                        intFuel = _intDefinedFuelCount
                                    ElseIf intFuel < 0 Then
                                        intFuel = _intDefinedFuelCount
                                    ElseIf intFuel >= _intDefinedFuelCount Then
                                        intFuel = _intDefinedFuelCount
                                    End If

                                Case CDSDefs.CDSSubstitutionRules.NonCoFireSO2, CDSDefs.CDSSubstitutionRules.NonCoFireO2

                                    intFuel = CInt(FindFuelStatus(intDataIndex).Value)

                                    ' An hour that is co-fired or has an unknown fuel goes to the
                                    ' fuel with the largest maximum value at that hour. Ties go to
                                    ' the later fuel because the test is >=. With maxes 5, 8, 8
                                    ' the pick moves from 0 to 1 to 2. Non-numeric maxes are
                                    ' skipped, and if fuel 0's max is non-numeric, nothing can
                                    ' replace it.
                                    If intFuel = CoFiredFuel OrElse intFuel < 0 OrElse intFuel >= _intDefinedFuelCount Then
                                        intFuel = 0

                                        For intI = 1 To _intDefinedFuelCount - 1
                                            If IsNumeric(_mdaaFuelMaxes(intI).RetrieveByIndex(intDataIndex).Value) Then
                                                If IsNumeric(_mdaaFuelMaxes(intFuel).RetrieveByIndex(intDataIndex).Value) Then
                                                    If CDbl(_mdaaFuelMaxes(intI).RetrieveByIndex(intDataIndex).Value) >= CDbl(_mdaaFuelMaxes(intFuel).RetrieveByIndex(intDataIndex).Value) Then
                                                        intFuel = intI
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If

                            End Select

                            ' Stores the hour's value in the chosen slot, updates the counters and
                            ' steps one hour back.
                            Select Case _intSubRule
                                Case CDSDefs.CDSSubstitutionRules.StandardSO2, CDSDefs.CDSSubstitutionRules.StandardO2, _
                                     CDSDefs.CDSSubstitutionRules.CoFireSO2, CDSDefs.CDSSubstitutionRules.NonCoFireSO2, CDSDefs.CDSSubstitutionRules.COFireO2, CDSDefs.CDSSubstitutionRules.NonCoFireO2, _
                                     CDSDefs.CDSSubstitutionRules.StandardHg

                                    ' ReDim Preserve grows the bin to count+1 elements, keeping
                                    ' earlier samples, and the value is written at index count;
                                    ' the first sample reuses the placeholder.
                                    ReDim Preserve _dblaDataToAverage(intFuel)(0)(_intaDataToAvgCount(intFuel)(0))
                                    ' Relies on good-data blocks holding raw values that CDbl can
                                    ' convert.
                                    _dblaDataToAverage(intFuel)(0)(_intaDataToAvgCount(intFuel)(0)) = CDbl(_mdaRawData.RetrieveByIndex(intDataIndex).Value)

                                    intTotalDataUsed = intTotalDataUsed + 1
                                    intUnitsAveraged = intUnitsAveraged + 1
                                    ' Stepping back goes by block offset; the absolute index is
                                    ' rebuilt from the block start on the next line.
                                    intCurrentDataIndex = intCurrentDataIndex - 1
                                    intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex
                                    _intaDataToAvgCount(intFuel)(0) += 1


                                Case CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2

                                    ' Every good hour is stored in its season's slot, but only
                                    ' hours whose block season matches the target's season count
                                    ' toward the quota. The walk therefore keeps going until
                                    ' enough same-season hours are found, and the return value
                                    ' includes the other season's hours too.
                                    If bolIsOzone = bolTargetIsOzone Then
                                        intTotalDataUsed = intTotalDataUsed + 1
                                    End If

                                    ReDim Preserve _dblaDataToAverage(intFuel)(0)(_intaDataToAvgCount(intFuel)(0))
                                    _dblaDataToAverage(intFuel)(0)(_intaDataToAvgCount(intFuel)(0)) = CDbl(_mdaRawData.RetrieveByIndex(intDataIndex).Value)

                                    _intaDataToAvgCount(intFuel)(0) += 1
                                    intUnitsAveraged = intUnitsAveraged + 1
                                    intCurrentDataIndex = intCurrentDataIndex - 1
                                    intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex

                                ' The remaining rules here are OzoneOnlySO2 and OzoneOnlyO2. Only
                                ' hours from ozone-season blocks are stored and counted; other
                                ' hours are stepped over. intBin is not set in this family, so it
                                ' is still 0.
                                Case Else

                                    If bolTargetIsOzone = True Then
                                        ReDim Preserve _dblaDataToAverage(intFuel)(intBin)(_intaDataToAvgCount(intFuel)(0))
                                        _dblaDataToAverage(intFuel)(0)(_intaDataToAvgCount(intFuel)(0)) = CDbl(_mdaRawData.RetrieveByIndex(intDataIndex).Value)

                                        _intaDataToAvgCount(intFuel)(0) += 1
                                        intTotalDataUsed = intTotalDataUsed + 1
                                        intUnitsAveraged = intUnitsAveraged + 1
                                    End If

                                    intCurrentDataIndex = intCurrentDataIndex - 1
                                    intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex
                            End Select

                            ' The checks run in order. An exhausted block (offset below 0) only
                            ' ends the block scan; meeting the quota or going past the look-back
                            ' limit ends the whole walk. The distance is target minus current
                            ' index, so with a limit of 100 and a target of 500, the walk stops
                            ' once the next index is 400 or lower.
                            If intCurrentDataIndex < 0 Then
                                bolReadyToLeave_Block = True
                            ElseIf intTotalDataUsed >= CDSDefs.CDSSO2_NeededValidHours Then
                                bolReadyToLeave_Block = True
                                bolReadyToLeave = True
                            ElseIf intTargetIndex - intDataIndex >= CDSDefs.CDSMaxLookBackHours Then
                                bolReadyToLeave_Block = True
                                bolReadyToLeave = True
                            End If
                        End While
                    End If

                    ' Moves to the previous block and starts at its last hour, start plus size
                    ' minus 1. When the walk has already finished, this step is harmless because
                    ' the loop test ends it.
                    intBlockIndex -= 1

                    If intBlockIndex < 0 Then
                        bolReadyToLeave = True
                    Else
                        intCurrentDataIndex = _sbaStatusBlocks(intBlockIndex).intBlockSize - 1
                        intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex

                        ' If the previous block's last hour is already past the look-back limit,
                        ' the walk stops without reading that block.
                        If intTargetIndex - intDataIndex >= CDSDefs.CDSMaxLookBackHours Then
                            bolReadyToLeave = True
                        End If
                    End If
                End While

                'Sort the data that we may want to average within each bin:
                For intJ = 0 To intN

                    ' Bins with count 0 still hold only the placeholder and are not sorted.
                    If _intaDataToAvgCount(intJ)(0) > 0 Then
                        Array.Sort(_dblaDataToAverage(intJ)(0))
                    End If

                Next

            ' The NOx family adds load bins 0 to _intMaxBinLoad inside each fuel slot.
            Case CDSDefs.CDSSubstitutionRules.StandardNOx, _
                 CDSDefs.CDSSubstitutionRules.CoFireNOx, CDSDefs.CDSSubstitutionRules.NonCoFireNOx, CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, _
                 CDSDefs.CDSSubstitutionRules.OpBinNOx, CDSDefs.CDSSubstitutionRules.NonOpBinNOx


                ' Slot counts follow the same scheme as the SO2/O2/Hg family, with OpBin and
                ' NonOpBin rules also using slot 0 only.
                Select Case _intSubRule
                    Case CDSDefs.CDSSubstitutionRules.StandardNOx, CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, _
                         CDSDefs.CDSSubstitutionRules.OpBinNOx, CDSDefs.CDSSubstitutionRules.NonOpBinNOx

                        intN = 0

                    Case CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx
                        intN = 1

                    Case CDSDefs.CDSSubstitutionRules.CoFireNOx
                        intN = _intDefinedFuelCount

                    Case CDSDefs.CDSSubstitutionRules.NonCoFireNOx
                        intN = _intDefinedFuelCount - 1

                        If intN < 0 Then intN = 0

                End Select

                ReDim _dblaDataToAverage(intN)
                ReDim _intaDataToAvgCount(intN)

                For intK = 0 To intN
                    ' Each slot gets _intMaxBinLoad+1 bins, each a one-element placeholder; the
                    ' counts start at 0 from ReDim.
                    ReDim _dblaDataToAverage(intK)(_intMaxBinLoad)
                    ReDim _intaDataToAvgCount(intK)(_intMaxBinLoad)

                    For intM = 0 To _intMaxBinLoad
                        _intaDataToAvgCount(0)(intM) = 0
                    Next
                Next

                intTotalDataUsed = 0
                intUnitsAveraged = 0

                bolReadyToLeave = False
                intBlockIndex = FindStatusBlockIndex(intTargetIndex)
                intCurrentDataIndex = intTargetIndex - _sbaStatusBlocks(intBlockIndex).intStartIndex
                intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex

                While bolReadyToLeave = False
                    If _sbaStatusBlocks(intBlockIndex).intValidity = CDSStatusBlockData.CDSBlockValidityStatus.GoodData Then

                        dtmTargetDate = _mdaRawData.IndexToDate(_sbaStatusBlocks(intBlockIndex).intStartIndex)
                        bolTargetIsOzone = MonthIsOzoneSeason(dtmTargetDate.Month)

                        bolReadyToLeave_Block = False

                        While bolReadyToLeave_Block = False
                            Select Case _intSubRule
                                ' For op-bin rules, the load value is the bin number. Non-numeric
                                ' loads, or loads outside 1 to _intMaxBinLoad, fall into bin 0.
                                ' With a maximum of 10: load 3 gives bin 3, while 0 or 11 give bin
                                ' 0.
                                Case CDSDefs.CDSSubstitutionRules.OpBinNOx

                                    mdCurrent = _mdaLoadData.RetrieveByIndex(intDataIndex)

                                    ' A missing load record is treated as an empty value and
                                    ' follows the non-numeric path.
                                    If mdCurrent Is Nothing Then mdCurrent = New CDSMonitorData()

                                    If IsNumeric(mdCurrent.Value) Then
                                        intBin = CInt(mdCurrent.Value)
                                    Else
                                        intBin = 0
                                    End If

                                    If intBin < 1 Then
                                        intBin = 0
                                    ElseIf intBin > _intMaxBinLoad Then
                                        intBin = 0
                                    End If

                                ' Non-op-bin rules pool every hour in bin 0.
                                Case CDSDefs.CDSSubstitutionRules.NonOpBinNOx
                                    intBin = 0

                                ' The remaining NOx rules clamp the load into 1 to _intMaxBinLoad,
                                ' and a non-numeric load counts as the top bin. With a maximum of
                                ' 10: 0 gives 1, 12 gives 10, and a blank gives 10, so bin 0 stays
                                ' empty.
                                Case Else

                                    mdCurrent = _mdaLoadData.RetrieveByIndex(intDataIndex)

                                    If mdCurrent Is Nothing Then mdCurrent = New CDSMonitorData()

                                    ' CInt rounds to the nearest integer, with halves going to the
                                    ' even neighbour, so 2.5 gives bin 2 and 3.5 gives bin 4.
                                    If IsNumeric(mdCurrent.Value) Then
                                        intBin = CInt(mdCurrent.Value)
                                    Else
                                        intBin = _intMaxBinLoad
                                    End If

                                    If intBin < 1 Then
                                        intBin = 1
                                    ElseIf intBin > _intMaxBinLoad Then
                                        intBin = _intMaxBinLoad
                                    End If

                            End Select

                            ' Fuel-slot choice is the same as in the SO2/O2/Hg family, including
                            ' the extra co-fired slot and the largest-max rule for non-co-fire.
                            Select Case _intSubRule
                                Case CDSDefs.CDSSubstitutionRules.StandardNOx, CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, _
                                     CDSDefs.CDSSubstitutionRules.OpBinNOx, CDSDefs.CDSSubstitutionRules.NonOpBinNOx

                                    intFuel = 0

                                Case CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx
                                    If bolTargetIsOzone = True Then
                                        intFuel = 0
                                    Else
                                        intFuel = 1
                                    End If

                                Case CDSDefs.CDSSubstitutionRules.CoFireNOx
                                    intFuel = CInt(FindFuelStatus(intDataIndex).Value)

                                    If intFuel = CoFiredFuel Then
                                        intFuel = _intDefinedFuelCount
                                    ElseIf intFuel < 0 Then
                                        intFuel = _intDefinedFuelCount
                                    ElseIf intFuel >= _intDefinedFuelCount Then
                                        intFuel = _intDefinedFuelCount
                                    End If

                                Case CDSDefs.CDSSubstitutionRules.NonCoFireNOx
                                    intFuel = CInt(FindFuelStatus(intDataIndex).Value)

                                    If intFuel = CoFiredFuel OrElse intFuel < 0 OrElse intFuel >= _intDefinedFuelCount Then
                                        intFuel = 0

                                        For intI = 1 To _intDefinedFuelCount - 1
                                            If IsNumeric(_mdaaFuelMaxes(intI).RetrieveByIndex(intDataIndex).Value) Then
                                                If IsNumeric(_mdaaFuelMaxes(intFuel).RetrieveByIndex(intDataIndex).Value) Then
                                                    If CDbl(_mdaaFuelMaxes(intI).RetrieveByIndex(intDataIndex).Value) >= CDbl(_mdaaFuelMaxes(intFuel).RetrieveByIndex(intDataIndex).Value) Then
                                                        intFuel = intI
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                            End Select

                            ' Stores the value under both the fuel slot and the load bin, using
                            ' the same grow-and-write pattern as above.
                            Select Case _intSubRule
                                Case CDSDefs.CDSSubstitutionRules.StandardNOx, CDSDefs.CDSSubstitutionRules.CoFireNOx, CDSDefs.CDSSubstitutionRules.NonCoFireNOx, _
                                     CDSDefs.CDSSubstitutionRules.OpBinNOx, CDSDefs.CDSSubstitutionRules.NonOpBinNOx

                                    ReDim Preserve _dblaDataToAverage(intFuel)(intBin)(_intaDataToAvgCount(intFuel)(intBin))
                                    _dblaDataToAverage(intFuel)(intBin)(_intaDataToAvgCount(intFuel)(intBin)) = CDbl(_mdaRawData.RetrieveByIndex(intDataIndex).Value)

                                    intTotalDataUsed = intTotalDataUsed + 1
                                    intUnitsAveraged = intUnitsAveraged + 1
                                    intCurrentDataIndex = intCurrentDataIndex - 1
                                    intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex
                                    _intaDataToAvgCount(intFuel)(intBin) += 1

                                Case CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx

                                    ' Every hour is stored under its season's slot and its bin,
                                    ' but only same-season hours count toward the NOx quota.
                                    If bolIsOzone = bolTargetIsOzone Then
                                        intTotalDataUsed = intTotalDataUsed + 1
                                    End If

                                    ReDim Preserve _dblaDataToAverage(intFuel)(intBin)(_intaDataToAvgCount(intFuel)(intBin))
                                    _dblaDataToAverage(intFuel)(intBin)(_intaDataToAvgCount(intFuel)(intBin)) = CDbl(_mdaRawData.RetrieveByIndex(intDataIndex).Value)

                                    _intaDataToAvgCount(intFuel)(intBin) += 1
                                    intUnitsAveraged = intUnitsAveraged + 1
                                    intCurrentDataIndex = intCurrentDataIndex - 1
                                    intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex

                                ' Only ozone-season blocks contribute; other hours are stepped
                                ' over without counting.
                                Case CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx

                                    If bolTargetIsOzone = True Then
                                        ReDim Preserve _dblaDataToAverage(intFuel)(intBin)(_intaDataToAvgCount(intFuel)(intBin))
                                        _dblaDataToAverage(intFuel)(intBin)(_intaDataToAvgCount(intFuel)(intBin)) = CDbl(_mdaRawData.RetrieveByIndex(intDataIndex).Value)

                                        _intaDataToAvgCount(intFuel)(intBin) += 1
                                        intTotalDataUsed = intTotalDataUsed + 1
                                        intUnitsAveraged = intUnitsAveraged + 1
                                    End If

                                    intCurrentDataIndex = intCurrentDataIndex - 1
                                    intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex

                            End Select

                            ' The exit order matches the SO2 family, but the quota is
                            ' CDSNOx_NeededValidHours.
                            If intCurrentDataIndex < 0 Then
                                bolReadyToLeave_Block = True
                            ElseIf intTotalDataUsed >= CDSDefs.CDSNOx_NeededValidHours Then
                                bolReadyToLeave_Block = True
                                bolReadyToLeave = True
                            ElseIf intTargetIndex - intDataIndex >= CDSDefs.CDSMaxLookBackHours Then
                                bolReadyToLeave_Block = True
                                bolReadyToLeave = True
                            End If
                        End While

                    End If

                    ' Here the block index moves only while the walk continues, so after the loop
                    ' intDataIndex still sits where the walk stopped, which the look-back record
                    ' below depends on.
                    If bolReadyToLeave = False Then
                        intBlockIndex = intBlockIndex - 1

                        If intBlockIndex < 0 Then
                            bolReadyToLeave = True
                        Else
                            intCurrentDataIndex = _sbaStatusBlocks(intBlockIndex).intBlockSize - 1
                            intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex

                            If intTargetIndex - intDataIndex >= CDSDefs.CDSMaxLookBackHours Then
                                bolReadyToLeave = True
                            End If
                        End If
                    End If
                End While


                ' intDataIndex has already been stepped past the last hour examined, so adding 1
                ' gives the oldest hour the walk reached. That index is saved on the status block
                ' holding the hour after the target.
                If bolReadyToLeave = True Then
                    intBlockIndex = FindStatusBlockIndex(intTargetIndex + 1)
                    _sbaStatusBlocks(intBlockIndex).intStartIndexOfLookbackPeriod = intDataIndex + 1
                End If

                'Sort the data that we may want to average within each bin:
                For intJ = 0 To intN
                    ' Every fuel slot and load bin that holds samples is sorted ascending in
                    ' place.
                    For intM = 0 To _intMaxBinLoad
                        If _intaDataToAvgCount(intJ)(intM) > 0 Then
                            Array.Sort(_dblaDataToAverage(intJ)(intM))
                        End If
                    Next

                Next

            ' The fuel family always uses two slots, each with _intMaxBinLoad+1 load bins,
            ' whatever the number of defined fuels.
            Case CDSDefs.CDSSubstitutionRules.StandardFuel, CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel, _
                 CDSDefs.CDSSubstitutionRules.OpBinFuel, CDSDefs.CDSSubstitutionRules.NonOpBinFuel

                'This is the substitution algorithm for substituting non-NOX pollutants
                'other than SO2, and O2

                'We will be averaging the data in the bins. In the low-load bins we will
                'only have non-Co-fired data, and in the high-load bins, if there is only
                'one defined fuel then we only have non-Co-fired data, otherwise we have
                'only Co-Fired data within the bins
                '
                'So, we may not need two averages for each load bin, but within this 
                'subroutine Fuel 0 will be non-Co Fired data, and fuel 1 will be 
                'Co-fired data. Note, this is regardless of whether there are one or
                'multiple fuels.

                ReDim _dblaDataToAverage(1)
                ReDim _dblaDataToAverage(0)(_intMaxBinLoad)
                ReDim _dblaDataToAverage(1)(_intMaxBinLoad)

                ReDim _intaDataToAvgCount(1)
                ReDim _intaDataToAvgCount(0)(_intMaxBinLoad)
                ReDim _intaDataToAvgCount(1)(_intMaxBinLoad)

                ' ReDim already zeroes these counts; the loop sets them explicitly.
                For intL = 0 To _intMaxBinLoad
                    _intaDataToAvgCount(0)(intL) = 0
                    _intaDataToAvgCount(1)(intL) = 0
                Next

                intTotalDataUsed = 0
                intTotalCoFiredDataUsed = 0
                intUnitsAveraged = 0

                bolReadyToLeave = False

                ' Values come from the raw series, or from the fuel series picked by intFuelIndex
                ' when the raw setup is not used.
                If UseRawDataSetup() Then
                    mdaCurrent = _mdaRawData
                Else
                    mdaCurrent = _mdaaFuelData(intFuelIndex)
                End If

                intBlockIndex = FindStatusBlockIndex(intTargetIndex)
                intCurrentDataIndex = intTargetIndex - _sbaStatusBlocks(intBlockIndex).intStartIndex
                intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex

                While bolReadyToLeave = False
                    If _sbaStatusBlocks(intBlockIndex).intValidity = CDSStatusBlockData.CDSBlockValidityStatus.GoodData Then

                        dtmTargetDate = mdaCurrent.IndexToDate(_sbaStatusBlocks(intBlockIndex).intStartIndex)
                        bolTargetIsOzone = MonthIsOzoneSeason(dtmTargetDate.Month)

                        bolReadyToLeave_Block = False

                        While bolReadyToLeave_Block = False

                            ' Chooses the load bin for the fuel rules.
                            Select Case _intSubRule
                                Case CDSDefs.CDSSubstitutionRules.NonOpBinFuel

                                    intBin = 0
                                ' The op-bin rule sends a non-numeric load, or one outside 1 to
                                ' _intMaxBinLoad, to bin 0, the same as OpBinNOx.
                                Case CDSDefs.CDSSubstitutionRules.OpBinFuel

                                    mdCurrent = _mdaLoadData.RetrieveByIndex(intDataIndex)

                                    If mdCurrent Is Nothing Then mdCurrent = New CDSMonitorData()

                                    If IsNumeric(mdCurrent.Value) Then
                                        intBin = CInt(mdCurrent.Value)
                                    Else
                                        intBin = 0
                                    End If

                                    If intBin < 1 Then
                                        intBin = 0
                                    ElseIf intBin > _intMaxBinLoad Then
                                        intBin = 0
                                    End If

                                ' Unlike the NOx rules, a non-numeric load here becomes 0 and is
                                ' then clamped up to bin 1. With a maximum of 10: blank gives 1,
                                ' 12 gives 10.
                                Case CDSDefs.CDSSubstitutionRules.StandardFuel, CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel

                                    mdCurrent = _mdaLoadData.RetrieveByIndex(intDataIndex)

                                    If mdCurrent Is Nothing Then mdCurrent = New CDSMonitorData()

                                    If IsNumeric(mdCurrent.Value) Then
                                        intBin = CInt(mdCurrent.Value)
                                    Else
                                        intBin = 0
                                    End If

                                    If intBin < 1 Then
                                        intBin = 1
                                    ElseIf intBin > _intMaxBinLoad Then
                                        intBin = _intMaxBinLoad
                                    End If

                            End Select

                            ' Only the co-fired marker sends an hour to slot 1; every other
                            ' status, including an unknown fuel, goes to slot 0.
                            intFuel = CInt(FindFuelStatus(intDataIndex).Value)

                            If intFuel = CoFiredFuel Then
                                intFuel = 1
                            Else
                                intFuel = 0
                            End If

                            ' Each slot has its own quota of CDSFuel_NeededOpHours. Once the
                            ' non-co-fired quota is full, further non-co-fired hours are not
                            ' stored and fall through to the plain step back below.
                            If intFuel = 0 AndAlso intTotalDataUsed < CDSDefs.CDSFuel_NeededOpHours Then

                                ' Under OzoneOnlyFuel, hours from non-ozone blocks are not stored;
                                ' every other fuel rule accepts all seasons.
                                If _intSubRule <> CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel OrElse _
                                    (_intSubRule = CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel AndAlso bolTargetIsOzone = True) Then

                                    ReDim Preserve _dblaDataToAverage(intFuel)(intBin)(_intaDataToAvgCount(intFuel)(intBin))
                                    _dblaDataToAverage(intFuel)(intBin)(_intaDataToAvgCount(intFuel)(intBin)) = CDbl(mdaCurrent.RetrieveByIndex(intDataIndex).Value)

                                    intTotalDataUsed = intTotalDataUsed + 1
                                    intUnitsAveraged = intUnitsAveraged + 1
                                    intCurrentDataIndex = intCurrentDataIndex - 1
                                    intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex


                                    _intaDataToAvgCount(intFuel)(intBin) += 1

                                    ' The hour has already been stepped past, so the jump skips
                                    ' the generic step back below; without it, an hour would be
                                    ' skipped.
                                    GoTo SkipFuelPastLabel
                                End If
                            End If

                            ' This is the co-fired branch, limited by its own counter rather than
                            ' intTotalDataUsed.
                            If intFuel = 1 AndAlso intTotalCoFiredDataUsed < CDSDefs.CDSFuel_NeededOpHours Then

                                If _intSubRule <> CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel OrElse _
                                    (_intSubRule = CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel AndAlso bolTargetIsOzone = True) Then

                                    ReDim Preserve _dblaDataToAverage(intFuel)(intBin)(_intaDataToAvgCount(intFuel)(intBin))
                                    _dblaDataToAverage(intFuel)(intBin)(_intaDataToAvgCount(intFuel)(intBin)) = CDbl(mdaCurrent.RetrieveByIndex(intDataIndex).Value)

                                    intTotalCoFiredDataUsed = intTotalCoFiredDataUsed + 1
                                    intUnitsAveraged = intUnitsAveraged + 1
                                    intCurrentDataIndex = intCurrentDataIndex - 1
                                    intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex


                                    _intaDataToAvgCount(intFuel)(intBin) += 1
                                    GoTo SkipFuelPastLabel
                                End If
                            End If

                            ' This is reached only for hours that were not stored (quota full or
                            ' wrong season); it moves one hour back.
                            intCurrentDataIndex = intCurrentDataIndex - 1
                            intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex

SkipFuelPastLabel:

                            ' With one defined fuel, only the non-co-fired quota must be met.
                            ' Otherwise both quotas must be met, so a unit with plenty of
                            ' non-co-fired hours keeps walking back, skipping them, until enough
                            ' co-fired hours or the look-back limit is reached.
                            If intCurrentDataIndex < 0 Then
                                bolReadyToLeave_Block = True
                            ElseIf _intDefinedFuelCount <= 1 AndAlso intTotalDataUsed >= CDSDefs.CDSFuel_NeededOpHours Then
                                bolReadyToLeave_Block = True
                                bolReadyToLeave = True
                            ElseIf intTotalDataUsed >= CDSDefs.CDSFuel_NeededOpHours AndAlso intTotalCoFiredDataUsed >= CDSDefs.CDSFuel_NeededOpHours Then
                                bolReadyToLeave_Block = True
                                bolReadyToLeave = True
                            ElseIf intTargetIndex - intDataIndex >= CDSDefs.CDSMaxLookBackHours Then
                                bolReadyToLeave_Block = True
                                bolReadyToLeave = True
                            End If
                        End While

                    End If

                    ' Moves to the previous block's last hour and stops if there is no earlier
                    ' block or that hour is already past the look-back limit.
                    intBlockIndex = intBlockIndex - 1

                    If intBlockIndex < 0 Then
                        bolReadyToLeave = True
                    Else
                        intCurrentDataIndex = _sbaStatusBlocks(intBlockIndex).intBlockSize - 1
                        intDataIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex + intCurrentDataIndex

                        If intTargetIndex - intDataIndex >= CDSDefs.CDSMaxLookBackHours Then
                            bolReadyToLeave = True
                        End If
                    End If
                End While

                'Sort the data that we may want to average within each bin:
                For intL = 0 To _intMaxBinLoad
                    ' Both slots of each bin are sorted independently, and empty placeholders are
                    ' skipped.
                    If _intaDataToAvgCount(0)(intL) > 0 Then
                        Array.Sort(_dblaDataToAverage(0)(intL))
                    End If

                    If _intaDataToAvgCount(1)(intL) > 0 Then
                        Array.Sort(_dblaDataToAverage(1)(intL))
                    End If
                Next
        End Select

        ' The count includes every stored value in all slots and bins, even out-of-season hours
        ' kept by the ozone/non-ozone rules.
        Return intUnitsAveraged

    End Function


End Class
