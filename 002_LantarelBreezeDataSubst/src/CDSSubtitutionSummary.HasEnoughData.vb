' Decides whether the monitor's series holds enough valid history before a target date to support
' substitution, and returns True when the look-back requirement is met. HasEnoughData picks the
' data source with UseRawDataSetup and checks the target index against the series bounds. It then
' runs two passes keyed on _intSubRule. The first pass walks _sbaStatusBlocks backwards from the
' target to find where the look-back begins, and it may return True early. The second pass counts
' Good hours forward from block zero against the gas, NOx or fuel thresholds in CDSDefs. The fuel
' paths call RecalculateStatusBlocks once per defined fuel before reading _sbaStatusBlocks, and
' every fuel must pass.
Imports Lantarel.Breeze.DataSubst.CDSDefs

''' --------------------------------------------------------------------------------
''' <summary>
'''   Breeze's Data Substitution Class for a single monitor.
''' </summary>
''' --------------------------------------------------------------------------------
Partial Public Class CDSSubtitutionSummary
#Region "Constants & Members"

#End Region 'Constants & Members

#Region "Public Methods"
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''   Returns a boolean saying if the data array has enough data after the
    '''   last substitution to calculate the appropriate emission rate for this
    '''   monitor.
    ''' </summary>
    ''' <param name="dtmTargetDate">
    '''   The Date and time to check for valid data before.
    ''' </param>
    ''' <returns>
    '''   Boolean telling if the last 720 or 2160 values are valid.
    ''' </returns>
    ''' --------------------------------------------------------------------------------
    Public Function HasEnoughData(ByVal dtmTargetDate As Date, Optional ByVal intNumOfValues As Integer = 1) As Boolean
        ' Holds the look-back start found by the first Select. The second Select then reuses it as
        ' the running block index in every counting loop.
        Dim intNewStartIndex As Integer
        ' The status block under examination while the first Select searches backwards. It is
        ' reassigned whenever FindFirstInvalidBlockBefore or the Down walk moves the search to an
        ' earlier block.
        Dim intBlockIndex As Integer
        ' Set when the ozone-season count must pass for the requested window. The OzoneOnly rules
        ' force it True, so only that count decides.
        Dim blnOzoneOnlyStartReached As Boolean
        ' Shared loop flag. Every While and Do loop below clears it before starting and sets it to
        ' leave, so a loop entered without resetting it would not run at all.
        Dim done As Boolean
        ' Running sum of Good block sizes for the SO2, O2, Hg and NOx forward counts. It is
        ' trimmed once it reaches the threshold.
        Dim intTotalValidCount As Integer
        ' How far the block that crossed the threshold reaches past the relevant start index. Only
        ' a positive value is subtracted from a count.
        Dim intTotalNeededCounter As Integer
        ' Date of a block's first value, used to test quarter starts and ozone-season membership.
        Dim newDate As Date
        ' tempint1 is a block index in the Down branches and the fuel counter in the For
        ' loops. intOzoneStartIndex is where the ozone count is trimmed to. intOzoneGoodCount and intNonOzoneGoodCount are
        ' good ozone-season and non-ozone counts.
        Dim tempint1 As Integer, intOzoneStartIndex As Integer, intOzoneGoodCount As Integer, intNonOzoneGoodCount As Integer
        ' First non-ozone index inside the requested window. It is the reference point for
        ' trimming intNonOzoneGoodCount.
        Dim intNonOzoneStartIndex As Integer
        ' Dual-use flag. In the seasonal branches it means a non-ozone count must also pass. In
        ' the multi-fuel branches it starts True and any fuel that fails clears it, so it ends
        ' True only when every fuel passed.
        Dim blnCountNonCoFireHours As Boolean
        ' Chooses between the single series _mdaRawData and the per-fuel series _mdaaFuelData for
        ' the bounds checks below. The fuel-series checks use _mdaaFuelData(0) as the reference
        ' for length and dates.
        Dim blnUseRawData As Boolean = UseRawDataSetup()

        ' A missing or empty raw series leaves nothing to count, so the answer is False and no
        ' message is raised.
        If blnUseRawData = True AndAlso (_mdaRawData Is Nothing OrElse _mdaRawData.DataCount = 0) Then Return False
        ' Same guard for the fuel series. Only element zero is checked here, and its count is the
        ' length every later fuel-series test uses.
        If blnUseRawData = False AndAlso (_mdaaFuelData Is Nothing OrElse _mdaaFuelData(0).DataCount = 0) Then Return False

        ' The whole check runs only when CertIndex() returns a negative value. A CertIndex() of
        ' zero or more skips to the final Else and returns True.
        If Not CertIndex() >= 0 Then
            ' DateToIndex converts the target date to a position in the series. Every later index
            ' comparison and block lookup starts from this value.
            Dim intTargetIndex As Integer = DateToIndex(dtmTargetDate)

            ' A target earlier than CertIndex() raises warning CDS-S004 and returns True, so it is
            ' treated as having enough data rather than as an error.
            If intTargetIndex < CertIndex() Then
                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: HasEnoughData", "CDS-S004", "Requested index is prior to certification.  Certification: " & _dtmCertDate & " Substitution: " & dtmTargetDate & ".")
                Return True
            End If

            'Check if the index is valid.
            If intTargetIndex < 0 Then
                ' A negative index means the date falls before the first value. The message quotes
                ' the start time of whichever series is in use, and the call answers False with
                ' error CDS-S005.
                Dim msg As String = "Index below range.  "
                If blnUseRawData = True Then
                    msg &= dtmTargetDate & " < " & _mdaRawData.StartTime & "."
                Else
                    msg &= dtmTargetDate & " < " & _mdaaFuelData(0).StartTime & "."
                End If
                ' Raised as an Error rather than a Warning, unlike the certification case, and the
                ' False result stops any counting.
                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: HasEnoughData", "CDS-S005", msg)
                Return False
            End If

            ' Each source gets two upper checks: first the target itself past the end, then the
            ' last of intNumOfValues values past the end. For example, with DataCount 100, target
            ' 95 and intNumOfValues 10, 95 + 10 - 1 = 104 lies past index 99, so CDS-S007 is
            ' raised for raw data.
            If blnUseRawData = True Then
                If intTargetIndex >= _mdaRawData.DataCount Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: HasEnoughData", "CDS-S006", "Index above range.  " & dtmTargetDate & " > " & _mdaRawData.EndTime & ".")
                    Return False
                ElseIf intTargetIndex + intNumOfValues - 1 >= _mdaRawData.DataCount Then
                    ' The message end date is the target plus (intNumOfValues - 1) steps of
                    ' SecondsInterval seconds, which matches the last index tested just above.
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: HasEnoughData", "CDS-S007", "Index & Count above range.  " & dtmTargetDate & " to " & dtmTargetDate.AddSeconds((intNumOfValues - 1) * _mdaRawData.SecondsInterval) & " > " & _mdaRawData.EndTime & ".")
                    Return False
                End If
            Else
                ' The fuel branch measures against _mdaaFuelData(0) only and mirrors the raw
                ' checks, using codes CDS-S008 and CDS-S009.
                If intTargetIndex >= _mdaaFuelData(0).DataCount Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: HasEnoughData", "CDS-S008", "Index above range.  " & dtmTargetDate & " > " & _mdaaFuelData(0).EndTime & ".")
                    Return False
                ElseIf intTargetIndex + intNumOfValues - 1 >= _mdaaFuelData(0).DataCount Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: HasEnoughData", "CDS-S009", "Index & Count above range.  " & dtmTargetDate & " to " & dtmTargetDate.AddSeconds((intNumOfValues - 1) * _mdaaFuelData(0).SecondsInterval) & " > " & _mdaaFuelData(0).EndTime & ".")
                    Return False
                End If
            End If

            ' First pass: locate where the look-back must begin relative to the target. A branch
            ' may return True at once when that start lies at least CDSMaxLookBackHours into the
            ' series. Otherwise control falls through to the counting pass below.
            Select Case _intSubRule
                'GAS
                Case CDSDefs.CDSSubstitutionRules.StandardNOx, CDSDefs.CDSSubstitutionRules.StandardSO2, _
                        CDSDefs.CDSSubstitutionRules.StandardO2, CDSDefs.CDSSubstitutionRules.CoFireNOx, _
                        CDSDefs.CDSSubstitutionRules.NonCoFireNOx, CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, _
                        CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, CDSDefs.CDSSubstitutionRules.CoFireSO2, _
                        CDSDefs.CDSSubstitutionRules.NonCoFireSO2, CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, _
                        CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, CDSDefs.CDSSubstitutionRules.OpBinNOx, _
                        CDSDefs.CDSSubstitutionRules.NonOpBinNOx, CDSDefs.CDSSubstitutionRules.CoFireO2, _
                        CDSDefs.CDSSubstitutionRules.NonCoFireO2, CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, _
                        CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2, CDSDefs.CDSSubstitutionRules.StandardHg
                    ' FindStatusBlockIndex gives the block that holds the target. That block's
                    ' validity decides how far back the look-back start moves.
                    intBlockIndex = FindStatusBlockIndex(intTargetIndex)
                    Select Case _sbaStatusBlocks(intBlockIndex).intValidity
                        Case Is = CDSDefs.CDSValidityTags.Invalid
                            ' Inside an Invalid block, the search jumps to the block that
                            ' FindFirstInvalidBlockBefore returns and uses that block's first
                            ' index as the start.
                            intBlockIndex = FindFirstInvalidBlockBefore(intBlockIndex)
                            intNewStartIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex
                        Case Is = CDSDefs.CDSValidityTags.Down
                            ' Inside a Down block, the search moves to an earlier operating block
                            ' or quarter-start block. That block's validity then chooses the
                            ' start.
                            tempint1 = FindFirstOperatingBlockOrQuarterStartBefore(intBlockIndex)
                            Select Case _sbaStatusBlocks(tempint1).intValidity
                                Case Is = CDSDefs.CDSValidityTags.Invalid
                                    ' An Invalid block found this way is handled like an Invalid
                                    ' target block: FindFirstInvalidBlockBefore picks the block
                                    ' whose first index becomes the start.
                                    intBlockIndex = FindFirstInvalidBlockBefore(tempint1)
                                    intNewStartIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex
                                Case Is = CDSDefs.CDSValidityTags.Down
                                    ' A Down block found this way leaves the start at the target
                                    ' itself.
                                    intNewStartIndex = intTargetIndex
                                Case Is = CDSDefs.CDSValidityTags.Good
                                    ' A Good block ends the search at its last index. For example,
                                    ' a Good block starting at 200 with size 24 gives a start of
                                    ' 200 + 24 - 1 = 223.
                                    intNewStartIndex = _sbaStatusBlocks(tempint1).intStartIndex + _sbaStatusBlocks(tempint1).intBlockSize - 1
                            End Select
                        Case Is = CDSDefs.CDSValidityTags.Good
                            ' A target already inside a Good block starts the look-back at the
                            ' target.
                            intNewStartIndex = intTargetIndex
                    End Select
                    ' This test reads _mdaRawData for every gas rule. A start at or past its
                    ' length leaves the Select and goes on to counting. A start at least
                    ' CDSMaxLookBackHours in answers True at once.
                    If intNewStartIndex >= _mdaRawData.DataCount Then
                        Exit Select
                    ElseIf intNewStartIndex >= CDSDefs.CDSMaxLookBackHours Then
                        Return True 'The beginning of the lookback is now beyond the start of the file.
                    End If
                ' Fuel rules repeat the gas block search when raw data is in use. Otherwise each
                ' defined fuel is searched separately and all must pass.
                Case CDSDefs.CDSSubstitutionRules.StandardFuel, CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel, _
                        CDSDefs.CDSSubstitutionRules.OpBinFuel, CDSDefs.CDSSubstitutionRules.NonOpBinFuel
                    If blnUseRawData Then
                        intBlockIndex = FindStatusBlockIndex(intTargetIndex)
                        Select Case _sbaStatusBlocks(intBlockIndex).intValidity
                            Case Is = CDSDefs.CDSValidityTags.Invalid
                                intBlockIndex = FindFirstInvalidBlockBefore(intBlockIndex)
                                intNewStartIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex
                            Case Is = CDSDefs.CDSValidityTags.Down
                                tempint1 = FindFirstOperatingBlockOrQuarterStartBefore(intBlockIndex)
                                Select Case _sbaStatusBlocks(tempint1).intValidity
                                    Case Is = CDSDefs.CDSValidityTags.Invalid
                                        intBlockIndex = FindFirstInvalidBlockBefore(tempint1)
                                        intNewStartIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex
                                    Case Is = CDSDefs.CDSValidityTags.Down
                                        intNewStartIndex = intTargetIndex
                                    Case Is = CDSDefs.CDSValidityTags.Good
                                        intNewStartIndex = _sbaStatusBlocks(tempint1).intStartIndex + _sbaStatusBlocks(tempint1).intBlockSize - 1
                                End Select
                            Case Is = CDSDefs.CDSValidityTags.Good
                                intNewStartIndex = intTargetIndex
                        End Select
                        ' Same early exit as the gas branch. A start past the series leaves the
                        ' Select, and a start at least CDSMaxLookBackHours in returns True.
                        If intNewStartIndex >= _mdaRawData.DataCount Then
                            Exit Select
                        ElseIf intNewStartIndex >= CDSDefs.CDSMaxLookBackHours Then
                            Return True 'The beginning of the lookback is now beyond the start of the file.
                        End If
                    Else
                        ' Starts True. Any fuel whose start fails the test after its block search
                        ' clears it, so the loop answers True only when every fuel passes.
                        blnCountNonCoFireHours = True
                        For tempint1 = 0 To _intDefinedFuelCount - 1
                            ' RecalculateStatusBlocks is called with the fuel index before
                            ' _sbaStatusBlocks is read. Each pass therefore searches the blocks as
                            ' that call leaves them for fuel tempint1.
                            RecalculateStatusBlocks(tempint1)
                            intBlockIndex = FindStatusBlockIndex(intTargetIndex)
                            Select Case _sbaStatusBlocks(intBlockIndex).intValidity
                                Case Is = CDSDefs.CDSValidityTags.Invalid
                                    intBlockIndex = FindFirstInvalidBlockBefore(intBlockIndex)
                                    intNewStartIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex
                                Case Is = CDSDefs.CDSValidityTags.Down
                                    ' A Down target block is traced back block by block, starting
                                    ' from the Down block's own first index, instead of through
                                    ' FindFirstOperatingBlockOrQuarterStartBefore.
                                    done = False
                                    intNewStartIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex
                                    newDate = _mdaaFuelData(0).IndexToDate(intNewStartIndex)
                                    ' A block starting at hour 0 on the first day of January,
                                    ' April, July or October begins a quarter, so the look-back
                                    ' starts at the target. For OzoneOnlyFuel a start on 1 May
                                    ' counts as well. For the other fuel rules a 1 May start falls
                                    ' through to the walk.
                                    If (newDate.Hour = 0 AndAlso newDate.Day = 1) Then
                                        Select Case newDate.Month
                                            Case 1, 4, 7, 10
                                                done = True
                                                intNewStartIndex = intTargetIndex
                                            Case 5
                                                If _intSubRule = CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel Then
                                                    done = True
                                                    intNewStartIndex = intTargetIndex
                                                End If
                                        End Select
                                    End If
                                    ' Walks earlier blocks one at a time. Running off the front
                                    ' uses block zero's start. An Invalid block defers to
                                    ' FindFirstInvalidBlockBefore. A Good block sets the start to
                                    ' the target. A Down block that starts a quarter stops the
                                    ' walk.
                                    Do Until done = True
                                        intBlockIndex -= 1
                                        If intBlockIndex < 0 Then
                                            done = True
                                            ' When no quarter start, Good block or Invalid block
                                            ' is met before block zero, the start falls back to
                                            ' block zero's first index.
                                            intNewStartIndex = _sbaStatusBlocks(0).intStartIndex
                                        ElseIf _sbaStatusBlocks(intBlockIndex).intValidity = CDSDefs.CDSValidityTags.Invalid Then
                                            done = True
                                            ' An earlier Invalid block hands the choice to
                                            ' FindFirstInvalidBlockBefore, just as an Invalid
                                            ' target block does.
                                            intBlockIndex = FindFirstInvalidBlockBefore(intBlockIndex)
                                            intNewStartIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex
                                        ElseIf _sbaStatusBlocks(intBlockIndex).intValidity = CDSValidityTags.Good Then
                                            done = True
                                            intNewStartIndex = intTargetIndex
                                        Else
                                            ' The start follows each Down block passed. Stopping
                                            ' at a quarter start therefore leaves the start at
                                            ' that block's first index, not at the target as in
                                            ' the first quarter test.
                                            intNewStartIndex = _sbaStatusBlocks(intBlockIndex).intStartIndex
                                            newDate = _mdaRawData.IndexToDate(intNewStartIndex)
                                            If (newDate.Hour = 0 AndAlso newDate.Day = 1) Then
                                                Select Case newDate.Month
                                                    Case 1, 4, 7, 10
                                                        done = True
                                                    Case 5
                                                        If _intSubRule = CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel Then
                                                            done = True
                                                        End If
                                                End Select
                                            End If
                                        End If
                                    Loop
                                Case Is = CDSDefs.CDSValidityTags.Good
                                    intNewStartIndex = intTargetIndex
                            End Select

                            ' A fuel passes only when its start lies inside the fuel series and at
                            ' least CDSMaxLookBackHours in. ANDing with True leaves the flag
                            ' unchanged, so one failure sticks for the rest of the loop.
                            If intNewStartIndex < _mdaaFuelData(0).DataCount AndAlso intNewStartIndex >= CDSDefs.CDSMaxLookBackHours Then
                                blnCountNonCoFireHours = blnCountNonCoFireHours And True
                            Else
                                blnCountNonCoFireHours = False
                            End If
                        Next
                        ' When every fuel passes, the answer is True now. Otherwise the flag is
                        ' cleared and the counting pass decides.
                        If blnCountNonCoFireHours Then Return True
                        blnCountNonCoFireHours = False
                    End If

                ' ReplaceWithMax needs no history, so it answers True before any counting.
                Case CDSDefs.CDSSubstitutionRules.ReplaceWithMax
                    Return True
            End Select

            ' Second pass: count Good hours forward from block zero against the thresholds in
            ' CDSDefs. Any branch that falls short drops to the closing Return False.
            Select Case _intSubRule
                Case CDSSubstitutionRules.StandardSO2, CDSSubstitutionRules.StandardO2, _
                        CDSSubstitutionRules.CoFireSO2, CDSSubstitutionRules.NonCoFireSO2, _
                        CDSSubstitutionRules.COFireO2, CDSSubstitutionRules.NonCoFireO2, _
                        CDSDefs.CDSSubstitutionRules.StandardHg
                    ' Adds whole Good block sizes from block zero until the total reaches
                    ' CDSSO2_NeededValidHours. It then subtracts the part of the crossing block
                    ' that lies past intTargetIndex. For example, a Good block spanning 100 to 149
                    ' with target 120 removes 149 - 120 = 29 from the total.
                    done = False
                    intNewStartIndex = 0
                    intTotalValidCount = 0
                    While done = False
                        ' Down and Invalid blocks add nothing but still advance the index, so
                        ' their values never count toward the total.
                        Select Case _sbaStatusBlocks(intNewStartIndex).intValidity
                            Case Is = CDSValidityTags.Good
                                intTotalValidCount += _sbaStatusBlocks(intNewStartIndex).intBlockSize
                        End Select
                        ' The trim is applied only once, because the loop stops here. If the
                        ' trimmed total falls below the threshold, the result is False.
                        If intTotalValidCount >= CDSDefs.CDSSO2_NeededValidHours Then
                            done = True
                            ' The overshoot is measured from the crossing block's last index back
                            ' to the target. A crossing block that ends at or before the target
                            ' leaves the total untouched.
                            intTotalNeededCounter = _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 - intTargetIndex
                            If intTotalNeededCounter > 0 Then
                                Select Case _sbaStatusBlocks(intNewStartIndex).intValidity
                                    Case Is = CDSValidityTags.Good
                                        intTotalValidCount -= intTotalNeededCounter
                                End Select
                            End If
                        Else
                            intNewStartIndex += 1
                        End If
                        ' Running out of blocks also ends the loop, with the total as it stands,
                        ' so a series with too few Good hours answers False.
                        If intNewStartIndex >= _sbaStatusBlocks.Length Then done = True
                    End While
                    If intTotalValidCount >= CDSDefs.CDSSO2_NeededValidHours Then Return True
                Case CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneNonOzoneSO2, _
                        CDSSubstitutionRules.OzoneOnlyO2, CDSSubstitutionRules.OzoneNonOzoneO2

                    ' Works out which seasons the requested window touches. Starting from the
                    ' target's block, later blocks are scanned until one starts in the other
                    ' season or one ends at or past the last requested index, target +
                    ' intNumOfValues - 1.
                    If MonthIsOzoneSeason(dtmTargetDate.Month) Then
                        intOzoneStartIndex = intTargetIndex
                        intNewStartIndex = FindStatusBlockIndex(intTargetIndex)
                        ' When the target sits in the last block, there is no later block to scan,
                        ' so the loop is skipped and only the target's season is required.
                        done = intNewStartIndex >= _sbaStatusBlocks.Length - 1
                        blnOzoneOnlyStartReached = True
                        ' An ozone target needs only the ozone count unless the scan finds a later
                        ' non-ozone block.
                        blnCountNonCoFireHours = False
                        While done = False
                            intNewStartIndex += 1
                            newDate = _mdaRawData.IndexToDate(_sbaStatusBlocks(intNewStartIndex).intStartIndex)
                            ' A later block starting outside the ozone season means the window
                            ' crosses into non-ozone time. That count becomes required and is
                            ' trimmed from the block's first index.
                            If Not MonthIsOzoneSeason(newDate.Month) Then
                                blnCountNonCoFireHours = True
                                done = True
                                intNonOzoneStartIndex = _sbaStatusBlocks(intNewStartIndex).intStartIndex
                            End If
                            If intNewStartIndex >= _sbaStatusBlocks.Length Then
                                done = True
                            ElseIf _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 >= intTargetIndex + intNumOfValues - 1 Then
                                done = True
                            End If
                        End While
                    Else
                        ' Mirror of the branch above for a non-ozone target. A later block
                        ' starting in season makes the ozone count required, trimmed from that
                        ' block's first index.
                        intNonOzoneStartIndex = intTargetIndex
                        intNewStartIndex = FindStatusBlockIndex(intTargetIndex)
                        done = intNewStartIndex >= _sbaStatusBlocks.Length - 1
                        blnCountNonCoFireHours = True
                        blnOzoneOnlyStartReached = False
                        While done = False
                            intNewStartIndex += 1
                            newDate = _mdaRawData.IndexToDate(_sbaStatusBlocks(intNewStartIndex).intStartIndex)
                            If MonthIsOzoneSeason(newDate.Month) Then
                                blnOzoneOnlyStartReached = True
                                done = True
                                intOzoneStartIndex = _sbaStatusBlocks(intNewStartIndex).intStartIndex
                            End If
                            If intNewStartIndex >= _sbaStatusBlocks.Length Then
                                done = True
                            ElseIf _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 >= intTargetIndex + intNumOfValues - 1 Then
                                done = True
                            End If
                        End While
                    End If

                    ' The OzoneOnly rules set aside what the scan found and require only the ozone
                    ' count, measured from the target.
                    If _intSubRule = CDSSubstitutionRules.OzoneOnlySO2 OrElse _intSubRule = CDSSubstitutionRules.OzoneOnlyO2 Then
                        intOzoneStartIndex = intTargetIndex
                        blnCountNonCoFireHours = False
                        blnOzoneOnlyStartReached = True
                    End If

                    ' Each Good block goes to intOzoneGoodCount or intNonOzoneGoodCount by the month of its first
                    ' value. The whole block is credited to one season even if it crosses the
                    ' boundary.
                    intNewStartIndex = 0
                    done = False
                    intOzoneGoodCount = 0
                    intNonOzoneGoodCount = 0
                    While done = False
                        Select Case _sbaStatusBlocks(intNewStartIndex).intValidity
                            Case Is = CDSValidityTags.Good
                                If MonthIsOzoneSeason(_mdaRawData.IndexToDate(_sbaStatusBlocks(intNewStartIndex).intStartIndex).Month) Then
                                    intOzoneGoodCount += _sbaStatusBlocks(intNewStartIndex).intBlockSize
                                Else
                                    intNonOzoneGoodCount += _sbaStatusBlocks(intNewStartIndex).intBlockSize
                                End If
                        End Select
                        ' The block index advances after every block. The exit checks below
                        ' decide whether the loop ends.
                        If intOzoneGoodCount >= CDSDefs.CDSSO2_NeededValidHours Then
                            ' Once the ozone count reaches the threshold, it loses the part of the
                            ' current block past intOzoneStartIndex. Because of the ElseIf, the
                            ' non-ozone count is trimmed only while the ozone count is below the
                            ' threshold. A count that stays at or above it is trimmed again on
                            ' each later block.
                            intTotalNeededCounter = _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 - intOzoneStartIndex
                            If intTotalNeededCounter > 0 Then
                                Select Case _sbaStatusBlocks(intNewStartIndex).intValidity
                                    Case Is = CDSValidityTags.Good
                                        intOzoneGoodCount -= intTotalNeededCounter
                                End Select
                            End If
                        ElseIf intNonOzoneGoodCount >= CDSDefs.CDSSO2_NeededValidHours Then
                            ' Same trim for the non-ozone count. For example, a crossing block
                            ' spanning 480 to 529 with intNonOzoneStartIndex 500 removes 529 - 500
                            ' = 29.
                            intTotalNeededCounter = _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 - intNonOzoneStartIndex
                            If intTotalNeededCounter > 0 Then
                                Select Case _sbaStatusBlocks(intNewStartIndex).intValidity
                                    Case Is = CDSValidityTags.Good
                                        intNonOzoneGoodCount -= intTotalNeededCounter
                                End Select
                            End If
                        End If
                        ' Stops at the last block, or once the counts the flags require have
                        ' reached the threshold: ozone alone, non-ozone alone, or both.
                        intNewStartIndex += 1
                        If intNewStartIndex >= _sbaStatusBlocks.Length Then
                            done = True
                        ElseIf (Not blnCountNonCoFireHours) AndAlso intOzoneGoodCount >= CDSDefs.CDSSO2_NeededValidHours Then
                            done = True
                        ElseIf (Not blnOzoneOnlyStartReached) AndAlso intNonOzoneGoodCount >= CDSDefs.CDSSO2_NeededValidHours Then
                            done = True
                        ElseIf intOzoneGoodCount >= CDSDefs.CDSSO2_NeededValidHours AndAlso intNonOzoneGoodCount >= CDSDefs.CDSSO2_NeededValidHours Then
                            done = True
                        End If
                    End While
                    ' Applies the same three conditions to the trimmed counts. Any other outcome
                    ' drops to Return False.
                    If (Not blnCountNonCoFireHours) AndAlso intOzoneGoodCount >= CDSDefs.CDSSO2_NeededValidHours Then
                        Return True
                    ElseIf (Not blnOzoneOnlyStartReached) AndAlso intNonOzoneGoodCount >= CDSDefs.CDSSO2_NeededValidHours Then
                        Return True
                    ElseIf intOzoneGoodCount >= CDSDefs.CDSSO2_NeededValidHours AndAlso intNonOzoneGoodCount >= CDSDefs.CDSSO2_NeededValidHours Then
                        Return True
                    End If
                ' NOx rules run the same forward count as the SO2 group, but against
                ' CDSNOx_NeededValidHours.
                Case CDSSubstitutionRules.StandardNOx, CDSSubstitutionRules.CoFireNOx, _
                        CDSSubstitutionRules.NonCoFireNOx, CDSSubstitutionRules.OpBinNOx, _
                        CDSSubstitutionRules.NonOpBinNOx
                    done = False
                    intNewStartIndex = 0
                    intTotalValidCount = 0
                    While done = False
                        Select Case _sbaStatusBlocks(intNewStartIndex).intValidity
                            Case Is = CDSValidityTags.Good
                                intTotalValidCount += _sbaStatusBlocks(intNewStartIndex).intBlockSize
                        End Select
                        ' As with SO2, the crossing block's overshoot past intTargetIndex is
                        ' removed once and the loop ends, so the trimmed total decides the result.
                        If intTotalValidCount >= CDSDefs.CDSNOx_NeededValidHours Then
                            done = True
                            intTotalNeededCounter = _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 - intTargetIndex
                            If intTotalNeededCounter > 0 Then
                                Select Case _sbaStatusBlocks(intNewStartIndex).intValidity
                                    Case Is = CDSValidityTags.Good
                                        intTotalValidCount -= intTotalNeededCounter
                                End Select
                            End If
                        Else
                            intNewStartIndex += 1
                        End If
                        ' Reaching the end of _sbaStatusBlocks ends the loop with the total as it
                        ' stands.
                        If intNewStartIndex >= _sbaStatusBlocks.Length Then done = True
                    End While
                    If intTotalValidCount >= CDSDefs.CDSNOx_NeededValidHours Then Return True

                ' Seasonal NOx rules repeat the SO2 and O2 seasonal logic step for step, with
                ' CDSNOx_NeededValidHours as the threshold.
                Case CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OzoneNonOzoneNOx

                    If MonthIsOzoneSeason(dtmTargetDate.Month) Then
                        intOzoneStartIndex = intTargetIndex
                        intNewStartIndex = FindStatusBlockIndex(intTargetIndex)
                        ' The scan is skipped when the target's block is the last one, so only the
                        ' target's own season is required.
                        done = intNewStartIndex >= _sbaStatusBlocks.Length - 1
                        blnOzoneOnlyStartReached = True
                        blnCountNonCoFireHours = False
                        While done = False
                            intNewStartIndex += 1
                            newDate = _mdaRawData.IndexToDate(_sbaStatusBlocks(intNewStartIndex).intStartIndex)
                            If Not MonthIsOzoneSeason(newDate.Month) Then
                                blnCountNonCoFireHours = True
                                done = True
                                intNonOzoneStartIndex = _sbaStatusBlocks(intNewStartIndex).intStartIndex
                            End If
                            If intNewStartIndex >= _sbaStatusBlocks.Length Then
                                done = True
                            ElseIf _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 >= intTargetIndex + intNumOfValues - 1 Then
                                done = True
                            End If
                        End While
                    Else
                        intNonOzoneStartIndex = intTargetIndex
                        intNewStartIndex = FindStatusBlockIndex(intTargetIndex)
                        done = intNewStartIndex >= _sbaStatusBlocks.Length - 1
                        blnCountNonCoFireHours = True
                        blnOzoneOnlyStartReached = False
                        While done = False
                            intNewStartIndex += 1
                            newDate = _mdaRawData.IndexToDate(_sbaStatusBlocks(intNewStartIndex).intStartIndex)
                            If MonthIsOzoneSeason(newDate.Month) Then
                                blnOzoneOnlyStartReached = True
                                done = True
                                intOzoneStartIndex = _sbaStatusBlocks(intNewStartIndex).intStartIndex
                            End If
                            If intNewStartIndex >= _sbaStatusBlocks.Length Then
                                done = True
                            ElseIf _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 >= intTargetIndex + intNumOfValues - 1 Then
                                done = True
                            End If
                        End While
                    End If
                    ' OzoneOnlyNOx keeps only the ozone requirement, measured from the target.
                    If _intSubRule = CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx Then
                        intOzoneStartIndex = intTargetIndex
                        blnCountNonCoFireHours = False
                        blnOzoneOnlyStartReached = True
                    End If

                    intNewStartIndex = 0
                    done = False
                    intOzoneGoodCount = 0
                    intNonOzoneGoodCount = 0
                    While done = False  'Loop until enough good values are detected
                        Select Case _sbaStatusBlocks(intNewStartIndex).intValidity
                            Case Is = CDSValidityTags.Good
                                If MonthIsOzoneSeason(_mdaRawData.IndexToDate(_sbaStatusBlocks(intNewStartIndex).intStartIndex).Month) Then
                                    intOzoneGoodCount += _sbaStatusBlocks(intNewStartIndex).intBlockSize
                                Else
                                    intNonOzoneGoodCount += _sbaStatusBlocks(intNewStartIndex).intBlockSize
                                End If
                        End Select
                        ' Same trimming as the SO2 seasonal loop. The ozone count takes precedence
                        ' through the ElseIf.
                        If intOzoneGoodCount >= CDSDefs.CDSNOx_NeededValidHours Then
                            intTotalNeededCounter = _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 - intOzoneStartIndex
                            If intTotalNeededCounter > 0 Then
                                Select Case _sbaStatusBlocks(intNewStartIndex).intValidity
                                    Case Is = CDSValidityTags.Good
                                        intOzoneGoodCount -= intTotalNeededCounter
                                End Select
                            End If
                        ElseIf intNonOzoneGoodCount >= CDSDefs.CDSNOx_NeededValidHours Then
                            intTotalNeededCounter = _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 - intNonOzoneStartIndex
                            If intTotalNeededCounter > 0 Then
                                Select Case _sbaStatusBlocks(intNewStartIndex).intValidity
                                    Case Is = CDSValidityTags.Good
                                        intNonOzoneGoodCount -= intTotalNeededCounter
                                End Select
                            End If
                        End If
                        ' Advances before the exit tests, so the last block examined is always one
                        ' below the index tested against Length.
                        intNewStartIndex += 1
                        If intNewStartIndex >= _sbaStatusBlocks.Length Then
                            done = True
                        ElseIf (Not blnCountNonCoFireHours) AndAlso intOzoneGoodCount >= CDSDefs.CDSNOx_NeededValidHours Then
                            done = True
                        ElseIf (Not blnOzoneOnlyStartReached) AndAlso intNonOzoneGoodCount >= CDSDefs.CDSNOx_NeededValidHours Then
                            done = True
                        ElseIf intOzoneGoodCount >= CDSDefs.CDSNOx_NeededValidHours AndAlso intNonOzoneGoodCount >= CDSDefs.CDSNOx_NeededValidHours Then
                            done = True
                        End If
                    End While
                    ' A result passes on ozone alone, non-ozone alone, or both, matching the flags
                    ' set by the window scan.
                    If (Not blnCountNonCoFireHours) AndAlso intOzoneGoodCount >= CDSDefs.CDSNOx_NeededValidHours Then
                        Return True
                    ElseIf (Not blnOzoneOnlyStartReached) AndAlso intNonOzoneGoodCount >= CDSDefs.CDSNOx_NeededValidHours Then
                        Return True
                    ElseIf intOzoneGoodCount >= CDSDefs.CDSNOx_NeededValidHours AndAlso intNonOzoneGoodCount >= CDSDefs.CDSNOx_NeededValidHours Then
                        Return True
                    End If
                ' The fuel counts split each value into co-fired and every other fuel status.
                ' bAnnual is True when more than one fuel is defined, and it lets intOilHours
                ' alone satisfy the final test.
                Case CDSSubstitutionRules.StandardFuel, CDSSubstitutionRules.OpBinFuel, CDSSubstitutionRules.NonOpBinFuel
                    Dim intOilHours As Integer, intCoFiredHours As Integer
                    Dim intstarthourindex As Integer, bdone2 As Boolean
                    Dim bAnnual As Boolean
                    If _intDefinedFuelCount <= 1 Then
                        bAnnual = False
                    Else
                        bAnnual = True
                    End If
                    ' With raw data, a single pass over _sbaStatusBlocks checks values from the
                    ' start of block zero up to the target.
                    If blnUseRawData Then
                        intNewStartIndex = 0
                        done = False
                        intOilHours = 0
                        intCoFiredHours = 0
                        While done = False  'Loop until enough good values are detected
                            Select Case _sbaStatusBlocks(intNewStartIndex).intValidity 'Check where to start the loop
                                ' Only Good blocks are read value by value. FindFuelStatus gives
                                ' each value's fuel status, which is converted with CInt before
                                ' comparison with CoFiredFuel.
                                Case Is = CDSValidityTags.Good 'Quarters with data don't calculate the first hour date of the block.
                                    intstarthourindex = _sbaStatusBlocks(intNewStartIndex).intStartIndex
                                    bdone2 = False
                                    While bdone2 = False
                                        ' A value whose fuel status equals CoFiredFuel counts
                                        ' as co-fired. Every other value counts toward
                                        ' intOilHours. Both counts stop at 720, so they can
                                        ' never pass it.
                                        If CInt(FindFuelStatus(intstarthourindex).Value) = CoFiredFuel Then
                                            If intCoFiredHours < CDSDefs.CDSFuel_NeededOpHours Then
                                                intCoFiredHours += 1
                                            End If
                                        Else
                                            If intOilHours < CDSDefs.CDSFuel_NeededOpHours Then
                                                intOilHours += 1
                                            End If
                                        End If
                                        ' Inner stop rules, in order: a single-fuel monitor stops
                                        ' once intOilHours reaches the threshold, any monitor
                                        ' stops when both counts have, and otherwise the walk
                                        ' stops at the block's last index or at the target.
                                        If bAnnual = False AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                            'End the while, We have had moer than 720 consecutive hours of the same fuel type.
                                            bdone2 = True
                                        ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                            'End the while, We have had 720 hours of both fuels in the year
                                            bdone2 = True
                                        ElseIf intstarthourindex >= _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 Then
                                            'End the while, We have looked at all the hours in the block and not gotten at least 720 of a single fuel type
                                            'But we haven't reached the beginning of our targeted hour.
                                            bdone2 = True
                                        ElseIf intstarthourindex >= intTargetIndex Then
                                            'We have gotten to our end of our look back.
                                            bdone2 = True
                                        Else
                                            ' Only this branch moves to the next value, so each
                                            ' value in a Good block is counted at most once.
                                            intstarthourindex += 1
                                        End If
                                    End While
                                ' Non-Good blocks are skipped whole. Setting the index to the
                                ' block's last position lets the target test below end the walk
                                ' once such a block reaches the target.
                                Case Else
                                    intstarthourindex = _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1
                            End Select
                            ' The outer stop rules repeat the inner ones, and also end the walk
                            ' when the last index examined reached the target.
                            If bAnnual = False AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                'exit the while.  We have had more than 720 consecutive hours of the same fuel type.
                                done = True
                            ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                'End the while, We have had 720 hours of both fuels in the year
                                done = True
                            ElseIf intstarthourindex >= intTargetIndex Then
                                'We have gotten to our end of our look back.
                                done = True
                            Else
                                intNewStartIndex += 1
                            End If
                            ' Running out of blocks ends the walk with whatever counts have built
                            ' up.
                            If intNewStartIndex >= _sbaStatusBlocks.Length Then
                                done = True
                            End If
                        End While
                        ' With bAnnual set, intOilHours reaching the threshold is enough.
                        ' Otherwise both counts must reach it. For example, a single-fuel monitor
                        ' with intOilHours at the threshold but intCoFiredHours below it falls
                        ' through to False.
                        If bAnnual AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                            Return True
                        ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                            Return True
                        End If
                    Else
                        'A flag that is used to make sure that each 720 block in the raw data has good data.  If one is false then return false.
                        blnCountNonCoFireHours = True
                        ' Per-fuel variant. The same walk runs once for each defined fuel after
                        ' RecalculateStatusBlocks, the counts are reset for each fuel, and every
                        ' fuel must pass.
                        For tempint1 = 0 To _intDefinedFuelCount - 1
                            RecalculateStatusBlocks(tempint1)
                            'Start looking at the most recent quarter.
                            intNewStartIndex = 0
                            'Just setting up the loop
                            done = False
                            intOilHours = 0
                            intCoFiredHours = 0
                            While done = False  'Loop until enough good values are detected
                                Select Case _sbaStatusBlocks(intNewStartIndex).intValidity 'Check where to start the loop
                                    Case Is = CDSValidityTags.Good 'Quarters with data don't calculate the first hour date of the block.
                                        intstarthourindex = _sbaStatusBlocks(intNewStartIndex).intStartIndex
                                        bdone2 = False
                                        While bdone2 = False
                                            ' FindFuelStatus is called with the same index for
                                            ' every fuel, so each pass differs only through the
                                            ' blocks RecalculateStatusBlocks leaves.
                                            If CInt(FindFuelStatus(intstarthourindex).Value) = CoFiredFuel Then
                                                If intCoFiredHours < CDSDefs.CDSFuel_NeededOpHours Then
                                                    intCoFiredHours += 1
                                                End If
                                            Else
                                                If intOilHours < CDSDefs.CDSFuel_NeededOpHours Then
                                                    intOilHours += 1
                                                End If
                                            End If
                                            If bAnnual = False AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                                'End the while, We have had moer than 720 consecutive hours of the same fuel type.
                                                bdone2 = True
                                            ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                                'End the while, We have had 720 hours of both fuels in the year
                                                bdone2 = True
                                            ElseIf intstarthourindex >= _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 Then
                                                'End the while, We have looked at all the hours in the block and not gotten at least 720 of a single fuel type
                                                'But we haven't reached the beginning of our targeted hour.
                                                bdone2 = True
                                            ElseIf intstarthourindex >= intTargetIndex Then
                                                'We have gotten to our end of our look back.
                                                bdone2 = True
                                            Else
                                                intstarthourindex += 1
                                            End If
                                        End While
                                    Case Else
                                        intstarthourindex = _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1
                                End Select
                                If bAnnual = False AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                    'exit the while.  We have had more than 720 consecutive hours of the same fuel type.
                                    done = True
                                ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                    'End the while, We have had 720 hours of both fuels in the year
                                    done = True
                                ElseIf intstarthourindex >= intTargetIndex Then
                                    'We have gotten to our end of our look back.
                                    done = True
                                Else
                                    intNewStartIndex += 1
                                End If
                                If intNewStartIndex >= _sbaStatusBlocks.Length Then
                                    done = True
                                End If
                            End While
                            ' A fuel passes on the same two conditions as the raw path. ANDing
                            ' with True keeps the flag, and one failing fuel clears it for good.
                            If bAnnual AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                blnCountNonCoFireHours = blnCountNonCoFireHours And True
                            ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                blnCountNonCoFireHours = blnCountNonCoFireHours And True
                            Else
                                blnCountNonCoFireHours = False
                            End If
                        Next
                        ' Answers True only when all fuels passed. Otherwise the flag is cleared
                        ' and the method reaches Return False.
                        If blnCountNonCoFireHours Then Return True
                        blnCountNonCoFireHours = False
                    End If
                ' OzoneOnlyFuel counts like the fuel rules above, but credits a value only when
                ' its month is in ozone season.
                Case CDSSubstitutionRules.OzoneOnlyFuel
                    Dim intOilHours As Integer, intCoFiredHours As Integer
                    Dim intstarthourindex As Integer, dtmHour As Date, bdone2 As Boolean
                    Dim bAnnual As Boolean
                    If _intDefinedFuelCount <= 1 Then
                        bAnnual = False
                    Else
                        bAnnual = True
                    End If
                    If blnUseRawData Then
                        intNewStartIndex = 0
                        done = False
                        intOilHours = 0
                        intCoFiredHours = 0
                        While done = False  'Loop until enough good values are detected
                            Select Case _sbaStatusBlocks(intNewStartIndex).intValidity 'Check where to start the loop
                                Case Is = CDSValidityTags.Good 'Quarters with data don't calculate the first hour date of the block.
                                    intstarthourindex = _sbaStatusBlocks(intNewStartIndex).intStartIndex
                                    ' dtmHour is taken once from the block's first value and never
                                    ' advanced. Every value in a Good block is therefore judged by
                                    ' that first month.
                                    dtmHour = _mdaRawData.IndexToDate(intstarthourindex)
                                    bdone2 = False
                                    While bdone2 = False
                                        If CInt(FindFuelStatus(intstarthourindex).Value) = CoFiredFuel Then
                                            ' Values outside the season still move the index
                                            ' toward the target but add to neither count.
                                            If intCoFiredHours < CDSDefs.CDSFuel_NeededOpHours AndAlso MonthIsOzoneSeason(dtmHour.Month) Then
                                                intCoFiredHours += 1
                                            End If
                                        Else
                                            If intOilHours < CDSDefs.CDSFuel_NeededOpHours AndAlso MonthIsOzoneSeason(dtmHour.Month) Then
                                                intOilHours += 1
                                            End If
                                        End If
                                        ' The stop rules match the non-seasonal fuel walk. Only
                                        ' in-season values can bring a count to the threshold.
                                        If bAnnual = False AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                            'exit the while.  We have had moer than 720 consecutive hours of the same fuel type.
                                            bdone2 = True
                                        ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                            'End the while, We have had 720 hours of both fuels in the year
                                            bdone2 = True
                                        ElseIf intstarthourindex >= _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 Then
                                            'End the while, We have looked at all the hours in the block and not gotten at least 720 of a single fuel type
                                            'But we haven't reached the beginning of our targeted hour.
                                            bdone2 = True
                                        ElseIf intstarthourindex >= intTargetIndex Then
                                            'We have gotten to our end of our look back.
                                            bdone2 = True
                                        Else
                                            intstarthourindex += 1
                                        End If
                                    End While
                                Case Else
                                    ' As in the other fuel walks, a non-Good block jumps to its
                                    ' last index so the target test can end the walk.
                                    intstarthourindex = _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1
                            End Select
                            If bAnnual = False AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                'exit the while.  We have had moer than 720 consecutive hours of the same fuel type.
                                done = True
                            ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                'End the while, We have had 720 hours of both fuels in the year
                                done = True
                            ElseIf intstarthourindex >= intTargetIndex Then
                                'We have gotten to our end of our look back.
                                done = True
                            Else
                                intNewStartIndex += 1
                            End If
                            If intNewStartIndex >= _sbaStatusBlocks.Length Then
                                done = True
                            End If
                        End While
                        ' The same two pass conditions as the non-seasonal fuel rules, applied to
                        ' in-season counts only.
                        If bAnnual AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                            Return True
                        ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                            Return True
                        End If
                    Else
                        'A flag that is used to make sure that each 720 block in the raw data has good data.  If one is false then return false.
                        blnCountNonCoFireHours = True
                        ' Per-fuel ozone variant. Each fuel is recalculated and walked with fresh
                        ' counts, with dates taken from _mdaaFuelData(0).
                        For tempint1 = 0 To _intDefinedFuelCount - 1
                            RecalculateStatusBlocks(tempint1)
                            'Start looking at the most recent quarter.
                            intNewStartIndex = 0
                            'Just setting up the loop
                            done = False
                            intOilHours = 0
                            intCoFiredHours = 0
                            While done = False  'Loop until enough good values are detected
                                Select Case _sbaStatusBlocks(intNewStartIndex).intValidity 'Check where to start the loop
                                    Case Is = CDSValidityTags.Good 'Quarters with data don't calculate the first hour date of the block.
                                        intstarthourindex = _sbaStatusBlocks(intNewStartIndex).intStartIndex
                                        ' The block's month comes from the first fuel series for
                                        ' every fuel, so all fuels share one season test per
                                        ' block.
                                        dtmHour = _mdaaFuelData(0).IndexToDate(intstarthourindex)
                                        bdone2 = False
                                        While bdone2 = False
                                            If CInt(FindFuelStatus(intstarthourindex).Value) = CoFiredFuel Then
                                                If intCoFiredHours < CDSDefs.CDSFuel_NeededOpHours AndAlso MonthIsOzoneSeason(dtmHour.Month) Then
                                                    intCoFiredHours += 1
                                                End If
                                            Else
                                                If intOilHours < CDSDefs.CDSFuel_NeededOpHours AndAlso MonthIsOzoneSeason(dtmHour.Month) Then
                                                    intOilHours += 1
                                                End If
                                            End If
                                            If bAnnual = False AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                                'exit the while.  We have had moer than 720 consecutive hours of the same fuel type.
                                                bdone2 = True
                                            ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                                'End the while, We have had 720 hours of both fuels in the year
                                                bdone2 = True
                                            ElseIf intstarthourindex >= _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1 Then
                                                'End the while, We have looked at all the hours in the block and not gotten at least 720 of a single fuel type
                                                'But we haven't reached the beginning of our targeted hour.
                                                bdone2 = True
                                            ElseIf intstarthourindex >= intTargetIndex Then
                                                'We have gotten to our end of our look back.
                                                bdone2 = True
                                            Else
                                                intstarthourindex += 1
                                            End If
                                        End While
                                    Case Else
                                        intstarthourindex = _sbaStatusBlocks(intNewStartIndex).intStartIndex + _sbaStatusBlocks(intNewStartIndex).intBlockSize - 1
                                End Select
                                If bAnnual = False AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                    'exit the while.  We have had moer than 720 consecutive hours of the same fuel type.
                                    done = True
                                ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                    'End the while, We have had 720 hours of both fuels in the year
                                    done = True
                                ElseIf intstarthourindex >= intTargetIndex Then
                                    'We have gotten to our end of our look back.
                                    done = True
                                Else
                                    intNewStartIndex += 1
                                End If
                                If intNewStartIndex >= _sbaStatusBlocks.Length Then
                                    done = True
                                End If
                            End While
                            ' One failing fuel clears the flag, and ANDing with True never sets it
                            ' back.
                            If bAnnual AndAlso intOilHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                blnCountNonCoFireHours = blnCountNonCoFireHours And True
                            ElseIf intOilHours >= CDSDefs.CDSFuel_NeededOpHours AndAlso intCoFiredHours >= CDSDefs.CDSFuel_NeededOpHours Then
                                blnCountNonCoFireHours = blnCountNonCoFireHours And True
                            Else
                                blnCountNonCoFireHours = False
                            End If
                        Next
                        ' True only when every defined fuel met its in-season requirement.
                        ' Otherwise the method returns False.
                        If blnCountNonCoFireHours Then Return True
                        blnCountNonCoFireHours = False
                    End If
                ' Matches the first pass, which already answers True for ReplaceWithMax.
                Case CDSSubstitutionRules.ReplaceWithMax
                    Return True
            End Select
            ' Reached when a counting branch fell short, or when a rule has no branch in either
            ' Select.
            Return False
        Else
            ' Any non-negative CertIndex() answers True without looking at the series.
            Return True
        End If
    End Function
#End Region 'Public Methods

End Class
