Imports Lantarel.Breeze.DataSubst.CDSDefs
Imports Lantarel.Breeze.DataSubst.CDSMonitorDataArray

Partial Public Class CDSSubtitutionSummary

    ''' <summary>
    ''' Rebuilds _sbaStatusBlocks as consecutive runs of samples of one class (Good, Down or
    ''' Invalid), starting at the certification index. A Good sample without a number counts as
    ''' Invalid. Example: from index 0, the samples Good, Good, Down, Down, Invalid give the
    ''' blocks (start 0, size 2, Good), (2, 2, Down) and (4, 1, Invalid).
    ''' </summary>
    Private Sub RecalculateStatusBlocks(Optional ByVal intArrayIndex As Integer = -1)
        Dim intIndex As Integer = 0, intCurrentStatusBlockIndex As Integer = 0, mdSample As CDSMonitorData
        Dim mmdaArray As CDSMonitorDataArray, mblnStopInnerLoop As Boolean
        Dim dtmTemp As Date, intRawMonth As Integer, intRawDay As Integer
        'deal with the first case where we need a default array
        If intArrayIndex < 0 AndAlso _mdaRawData Is Nothing OrElse intArrayIndex >= _intDefinedFuelCount Then
            ReDim _sbaStatusBlocks(0)
            _sbaStatusBlocks(0).intStartIndex = 0
            _sbaStatusBlocks(0).intValidity = CDSValidityTags.Invalid
            _sbaStatusBlocks(0).intBlockSize = 0
            Return
        End If
        'get the array index were going to put status blocks on and class the getarray function
        intIndex = CertIndex()
        ' A certification date that CertIndex reports as -1 makes the walk start at the first
        ' sample.
        If intIndex < 0 Then intIndex = 0
        If UseRawDataSetup() = True Then
            mmdaArray = _mdaRawData
        Else
            mmdaArray = _mdaaFuelData(intArrayIndex)
        End If
        ' With no samples the result is one Invalid block of size zero, not an empty array.
        If mmdaArray.DataCount > 0 Then
            'now get a data sample
            mdSample = mmdaArray.RetrieveByIndex(intIndex)
            ' A missing sample is replaced by a default object, so the Validity tests below
            ' never read Nothing.
            If mdSample Is Nothing Then mdSample = New CDSMonitorData()
        Else
            'this cannot happen with this case, we have no data we will 
            'assume everything is invalid... because if there is no data than cdc will not substitute
            ReDim _sbaStatusBlocks(0)
            _sbaStatusBlocks(0).intStartIndex = 0
            _sbaStatusBlocks(0).intValidity = CDSValidityTags.Invalid
            _sbaStatusBlocks(0).intBlockSize = 0
            Return
        End If
        ' we are going to walk the sample array
        'we are going to treat this like a while loop
        'because in the outer loop we move forward until 
        'we hit the end of the array
        Do While intIndex < mmdaArray.DataCount
            'get the month for comparision
            intRawMonth = mmdaArray.IndexToDate(intIndex).Month

            'we have found a new status block
            ReDim Preserve _sbaStatusBlocks(0 To intCurrentStatusBlockIndex)
            ' The array grows by one element per block, so its length always equals the number
            ' of blocks found so far.
            _sbaStatusBlocks(intCurrentStatusBlockIndex).intStartIndex = intIndex
            _sbaStatusBlocks(intCurrentStatusBlockIndex).intBlockSize = 1
            Select Case mdSample.Validity
                Case CDSValidityTags.Good
                    If mdSample.IsTagGoodWithNumber = True Then
                        _sbaStatusBlocks(intCurrentStatusBlockIndex).intValidity = CDSValidityTags.Good
                    Else
                        _sbaStatusBlocks(intCurrentStatusBlockIndex).intValidity = CDSValidityTags.Invalid
                    End If
                Case CDSValidityTags.Down
                    _sbaStatusBlocks(intCurrentStatusBlockIndex).intValidity = CDSValidityTags.Down
                Case CDSValidityTags.Invalid, CDSValidityTags.NonReplacable
                    _sbaStatusBlocks(intCurrentStatusBlockIndex).intValidity = CDSValidityTags.Invalid
            End Select
            ' The sample that ends the inner loop stays in mdSample, with intIndex pointing
            ' at it. The outer loop opens the next block from that same sample, so no hour is
            ' skipped or counted twice.
            mblnStopInnerLoop = False
            Do While mblnStopInnerLoop = False
                intIndex += 1
                'if we have hit the end of the array before stopping 
                'then we just need to stop
                'this is the normal way that we come out of the inner loop
                If intIndex >= mmdaArray.DataCount Then
                    mblnStopInnerLoop = True
                    'else we either move forward or stop based on the current status block and the next sample value
                Else
                    'get the next month for comparision
                    intRawMonth = mmdaArray.IndexToDate(intIndex).Month
                    'get the next data sample
                    mdSample = mmdaArray.RetrieveByIndex(intIndex)
                    If mdSample Is Nothing Then mdSample = New CDSMonitorData()
                    ' A block keeps growing only while the next sample matches its class. The
                    ' first mismatch ends it.
                    Select Case _sbaStatusBlocks(intCurrentStatusBlockIndex).intValidity
                        Case CDSValidityTags.Good
                            If mdSample.IsTagGoodWithNumber = False Then mblnStopInnerLoop = True
                        Case CDSValidityTags.Down
                            If mdSample.IsTagDown = False Then mblnStopInnerLoop = True
                        Case CDSValidityTags.Invalid
                            If mdSample.IsTagInvalid = False Then mblnStopInnerLoop = True
                    End Select
                    ' Only rules 1 to 6 split a block at a quarter start. Under any other
                    ' rule, a run of the same class can span quarters.
                    Select Case _intSubRule
                        Case CDSSubstitutionRules.Rule1, CDSSubstitutionRules.Rule2, _
                                        CDSSubstitutionRules.Rule3, CDSSubstitutionRules.Rule4, _
                                        CDSSubstitutionRules.Rule5, CDSSubstitutionRules.Rule6
                            'these are per quarter rules
                            'so find the next quarter
                            'months are jan,apr,jul,otc
                            dtmTemp = mmdaArray.IndexToDate(intIndex)
                            intRawMonth = dtmTemp.Month
                            intRawDay = dtmTemp.Day
                            ' A quarter starts at hour 0 on day 1 of January, April, July or
                            ' October. A sample at 1 April 00:00 therefore opens a new block
                            ' even when 31 March 23:00 had the same class.
                            If dtmTemp.Hour = 0 AndAlso intRawDay = 1 Then
                                Select Case intRawMonth
                                    'january, aprill, jult, october
                                    Case 1, 4, 7, 10
                                        mblnStopInnerLoop = True
                                    'short( aprill, november, december)
                                    Case 5
                                        Select Case _intSubRule
                                            Case CDSSubstitutionRules.Rule7, CDSSubstitutionRules.Rule8, _
                                                            CDSSubstitutionRules.Rule9, CDSSubstitutionRules.Rule13, CDSSubstitutionRules.Rule14, _
                                                            CDSSubstitutionRules.Rule21, CDSSubstitutionRules.Rule22
                                                mblnStopInnerLoop = True
                                        End Select
                                End Select
                            End If
                    End Select
                End If
                'the sample belongs to the current block
                If mblnStopInnerLoop = False Then
                    ' Only samples kept in the block add to its size, so each block starts
                    ' where the previous one ended: start(n + 1) = start(n) + size(n).
                    _sbaStatusBlocks(intCurrentStatusBlockIndex).intBlockSize += 1
                End If
            Loop
            intCurrentStatusBlockIndex += 1
        Loop

    End Sub

    ''' <summary>
    ''' Index of the certification date in the raw array, or in fuel array 0 for fuel data. Any
    ''' result below -1 becomes -1, so callers need only test for a negative value.
    ''' </summary>
    Private Function CertIndex() As Integer
        Dim intRet As Integer
        If UseRawDataSetup() = True Then
            intRet = _mdaRawData.DateToIndex(_dtmCertDate)
        Else
            intRet = _mdaaFuelData(0).DateToIndex(_dtmCertDate)
        End If
        If intRet < -1 Then intRet = -1
        Return intRet
    End Function

    ''' <summary>
    ''' Same lookup and clamping as CertIndex, for any date.
    ''' </summary>
    Private Function DateToIndex(ByVal dtmTargetDate As Date) As Integer
        Dim intRet As Integer
        If UseRawDataSetup() = True Then
            intRet = _mdaRawData.DateToIndex(dtmTargetDate)
        Else
            intRet = _mdaaFuelData(0).DateToIndex(dtmTargetDate)
        End If
        If intRet < -1 Then intRet = -1
        Return intRet
    End Function

    ''' <summary>
    ''' Returns the last block whose start is at or before intTargetIndex. This relies on starts
    ''' rising with the block index. Example: with starts 0, 2 and 4, a target of 3 gives 1. A
    ''' target before every start gives 0.
    ''' </summary>
    Private Function FindStatusBlockIndex(ByVal intTargetIndex As Integer) As Integer
        Dim intIndex As Integer
        intIndex = _sbaStatusBlocks.Length - 1
        Do While intIndex > 0 AndAlso _sbaStatusBlocks(intIndex).intStartIndex > intTargetIndex
            intIndex -= 1
        Loop
        Return intIndex
    End Function

    ''' <summary>
    ''' Returns the nearest block at or before intBlockIndex whose validity is Good, or 0
    ''' when none is found.
    ''' </summary>
    Private Function FindFirstValidBlockBefore(ByVal intBlockIndex As Integer) As Integer
        Dim intIndex As Integer
        intIndex = intBlockIndex
        Do While intIndex > 0 AndAlso _sbaStatusBlocks(intIndex).intValidity <> CDSValidityTags.Good
            intIndex -= 1
        Loop
        Return intIndex
    End Function

    ''' <summary>
    ''' Returns the nearest Good block after intBlockIndex. When none exists, or
    ''' intBlockIndex is the last block, the last block is returned whatever its validity.
    ''' </summary>
    Private Function FindFirstValidBlockAfter(ByVal intBlockIndex As Integer) As Integer
        Dim intIndex As Integer
        intIndex = intBlockIndex + 1
        If intIndex >= _sbaStatusBlocks.Length Then intIndex = _sbaStatusBlocks.Length - 1
        Do While intIndex < _sbaStatusBlocks.Length - 1 AndAlso _sbaStatusBlocks(intIndex).intValidity <> CDSValidityTags.Good
            intIndex += 1
        Loop
        Return intIndex
    End Function

    ''' <summary>
    ''' A block that is not Down is returned as is. From a Down block, earlier Down blocks are
    ''' skipped until a Good or Invalid block is met. Running off the start gives 0, and block 0
    ''' may itself be Down.
    ''' </summary>
    Private Function FindFirstOperatingBlockBefore(ByVal intBlockIndex As Integer) As Integer
        Dim intIndex As Integer
        intIndex = intBlockIndex

        Dim blnalreadyvalid As Boolean

        If _sbaStatusBlocks(intBlockIndex).intValidity = CDSValidityTags.Down Then
            blnalreadyvalid = False
        Else
            blnalreadyvalid = True
        End If

        Do While blnalreadyvalid = False
            intIndex -= 1
            If intIndex < 0 Then
                intIndex = 0
                blnalreadyvalid = True
            Else
                Select Case _sbaStatusBlocks(intIndex).intValidity
                    Case CDSValidityTags.Good, CDSValidityTags.Invalid
                        blnalreadyvalid = True
                    Case CDSValidityTags.Down
                        'down blocks are skipped
                End Select
            End If
        Loop

        Return intIndex
    End Function


    ''' <summary>
    ''' Works like FindFirstOperatingBlockBefore, but the search also stops at a block that
    ''' starts a quarter, so it never reaches into the previous quarter. A Down block that
    ''' itself starts a quarter is returned unchanged.
    ''' </summary>
    Private Function FindFirstOperatingBlockOrQuarterStartBefore(ByVal intBlockIndex As Integer) As Integer
        Dim intIndex As Integer
        intIndex = intBlockIndex

        Dim blnalreadyvalid As Boolean
        Dim dtmTemp As DateTime, intRawMonth As Integer, intRawDay As Integer


        If _sbaStatusBlocks(intBlockIndex).intValidity = CDSValidityTags.Down Then
            blnalreadyvalid = False
        Else
            blnalreadyvalid = True
        End If

        ' Block start indexes are turned into dates through the raw array, or through fuel
        ' array 0 for fuel data.
        If UseRawDataSetup() Then
            dtmTemp = _mdaRawData.IndexToDate(_sbaStatusBlocks(intIndex).intStartIndex)
        Else
            dtmTemp = _mdaaFuelData(0).IndexToDate(_sbaStatusBlocks(intIndex).intStartIndex)
        End If
        intRawMonth = dtmTemp.Month
        intRawDay = dtmTemp.Day
        If dtmTemp.Hour = 0 AndAlso intRawDay = 1 Then
            Select Case intRawMonth
                'january, aprill, jult, october
                Case 1, 4, 7, 10
                    blnalreadyvalid = True
                    'short( aprill, november, december)
                Case 5
                    ' Under rules 7, 8, 9, 13, 14, 21 and 22, a block starting at hour 0 on 1
                    ' May also ends the search.
                    Select Case _intSubRule
                        Case CDSSubstitutionRules.Rule7, CDSSubstitutionRules.Rule8, _
                                        CDSSubstitutionRules.Rule9, CDSSubstitutionRules.Rule13, CDSSubstitutionRules.Rule14, _
                                        CDSSubstitutionRules.Rule21, CDSSubstitutionRules.Rule22
                            blnalreadyvalid = True
                    End Select
            End Select
        End If

        Do While blnalreadyvalid = False

            intIndex -= 1
            If intIndex < 0 Then
                intIndex = 0
                blnalreadyvalid = True
            Else
                Select Case _sbaStatusBlocks(intIndex).intValidity
                    Case CDSValidityTags.Good, CDSValidityTags.Invalid
                        blnalreadyvalid = True
                    Case CDSValidityTags.Down
                        'down blocks are skipped
                End Select
                'due to lagin substiution on rule 5/ 13 ,9and 14, the numberless block starting january, april,
                'july or october does not count as valid init
                'if it is january april july or october
                If UseRawDataSetup() Then
                    dtmTemp = _mdaRawData.IndexToDate(_sbaStatusBlocks(intIndex).intStartIndex)
                Else
                    dtmTemp = _mdaaFuelData(0).IndexToDate(_sbaStatusBlocks(intIndex).intStartIndex)
                End If
                intRawMonth = dtmTemp.Month
                intRawDay = dtmTemp.Day
                If dtmTemp.Hour = 0 AndAlso intRawDay = 1 Then
                    Select Case intRawMonth
                        'january, aprill, jult, october
                        Case 1, 4, 7, 10
                            blnalreadyvalid = True
                            'short( aprill, november, december)
                        Case 5
                            Select Case _intSubRule
                                Case CDSSubstitutionRules.Rule7, CDSSubstitutionRules.Rule8, _
                                                CDSSubstitutionRules.Rule9, CDSSubstitutionRules.Rule13, CDSSubstitutionRules.Rule14, _
                                                CDSSubstitutionRules.Rule21, CDSSubstitutionRules.Rule22
                                    blnalreadyvalid = True

                            End Select
                    End Select
                End If
            End If
        Loop


        Return intIndex
    End Function

    ''' <summary>
    ''' A block that is not Invalid gives the next Invalid block at or after it, or the last
    ''' block. From an Invalid block that does not start a quarter, the search steps back over
    ''' Invalid and Down blocks to the nearest Good block or block starting a quarter, then goes
    ''' forward again from there to the first Invalid block of the run.
    ''' </summary>
    Private Function FindFirstInvalidBlockBefore(ByVal intBlockIndex As Integer) As Integer
        Dim intIndex As Integer
        intIndex = intBlockIndex


        Dim blnAlreadyValid As Boolean

        Dim dtmTemp As DateTime, intRawMonth As Integer, intRawDay As Integer

        If _sbaStatusBlocks(intBlockIndex).intValidity = CDSValidityTags.Invalid Then
            blnAlreadyValid = False
        Else
            blnAlreadyValid = True
        End If

        If UseRawDataSetup() Then
            dtmTemp = _mdaRawData.IndexToDate(_sbaStatusBlocks(intIndex).intStartIndex)
        Else
            dtmTemp = _mdaaFuelData(0).IndexToDate(_sbaStatusBlocks(intIndex).intStartIndex)
        End If
        intRawMonth = dtmTemp.Month
        intRawDay = dtmTemp.Day
        If dtmTemp.Hour = 0 AndAlso intRawDay = 1 Then
            Select Case intRawMonth
                'january, aprill, jult, october
                Case 1, 4, 7, 10
                    blnAlreadyValid = True
                    'short( aprill, november, december)
                Case 5
                    Select Case _intSubRule
                        Case CDSSubstitutionRules.Rule7, CDSSubstitutionRules.Rule8, _
                                        CDSSubstitutionRules.Rule9, CDSSubstitutionRules.Rule13, CDSSubstitutionRules.Rule14, _
                                        CDSSubstitutionRules.Rule21, CDSSubstitutionRules.Rule22
                            blnAlreadyValid = True
                    End Select
            End Select
        End If

        Do While blnAlreadyValid = False
            intIndex -= 1
            If intIndex < 0 Then
                blnAlreadyValid = True
            ElseIf _sbaStatusBlocks(intIndex).intValidity = CDSValidityTags.Good Then
                blnAlreadyValid = True
            Else
                If UseRawDataSetup() Then
                    dtmTemp = _mdaRawData.IndexToDate(_sbaStatusBlocks(intIndex).intStartIndex)
                Else
                    dtmTemp = _mdaaFuelData(0).IndexToDate(_sbaStatusBlocks(intIndex).intStartIndex)
                End If
                intRawMonth = dtmTemp.Month
                intRawDay = dtmTemp.Day
                If dtmTemp.Hour = 0 AndAlso intRawDay = 1 Then
                    Select Case intRawMonth
                        'january, aprill, jult, october
                        Case 1, 4, 7, 10
                            blnAlreadyValid = True
                            'short( aprill, november, december)
                        Case 5
                            Select Case _intSubRule
                                Case CDSSubstitutionRules.Rule7, CDSSubstitutionRules.Rule8, _
                                                CDSSubstitutionRules.Rule9, CDSSubstitutionRules.Rule13, CDSSubstitutionRules.Rule14, _
                                                CDSSubstitutionRules.Rule21, CDSSubstitutionRules.Rule22
                                    blnAlreadyValid = True
                            End Select
                    End Select
                End If
            End If
        Loop
        ' Running off the start returns block 0 without checking its validity.
        If intIndex < 0 Then
            intIndex = 0
        Else
            Do While intIndex < _sbaStatusBlocks.Length - 1 AndAlso _sbaStatusBlocks(intIndex).intValidity <> CDSValidityTags.Invalid
                intIndex += 1
            Loop
        End If
        Return intIndex
    End Function


    ''' <summary>
    ''' A block that is not Invalid is returned as is. From an Invalid block, the scan moves
    ''' forward over Invalid and Down blocks. It stops before the next Good block, before a
    ''' quarter start, or at the last block. The final loop then steps back to the nearest
    ''' Invalid block no earlier than intBlockIndex.
    ''' </summary>
    Private Function FindLastInvalidBlockAfter(ByVal intBlockIndex As Integer) As Integer
        Dim intIndex As Integer
        intIndex = intBlockIndex
        Dim blnAlreadyValid As Boolean

        If _sbaStatusBlocks(intIndex).intValidity <> CDSValidityTags.Invalid Then
            blnAlreadyValid = True
        End If
        Dim dtmTemp As DateTime, intRawMonth As Integer, intRawDay As Integer

        Do While blnAlreadyValid = False
            intIndex += 1
            If intIndex > _sbaStatusBlocks.Length - 1 Then
                blnAlreadyValid = True
                intIndex -= 1
            ElseIf _sbaStatusBlocks(intIndex).intValidity = CDSValidityTags.Good Then
                blnAlreadyValid = True
                ' Stepping back keeps the Good block out of the result.
                intIndex -= 1
            Else
                If UseRawDataSetup() Then
                    dtmTemp = _mdaRawData.IndexToDate(_sbaStatusBlocks(intIndex).intStartIndex)
                Else
                    dtmTemp = _mdaaFuelData(0).IndexToDate(_sbaStatusBlocks(intIndex).intStartIndex)
                End If
                intRawMonth = dtmTemp.Month
                intRawDay = dtmTemp.Day
                If dtmTemp.Hour = 0 AndAlso intRawDay = 1 Then
                    Select Case intRawMonth
                        'january, aprill, jult, october
                        Case 1, 4, 7, 10
                            blnAlreadyValid = True
                            intIndex -= 1
                            'short( aprill, november, december)
                        Case 5
                            Select Case _intSubRule
                                Case CDSSubstitutionRules.Rule7, CDSSubstitutionRules.Rule8, _
                                                CDSSubstitutionRules.Rule9, CDSSubstitutionRules.Rule13, CDSSubstitutionRules.Rule14, _
                                                CDSSubstitutionRules.Rule21, CDSSubstitutionRules.Rule22
                                    blnAlreadyValid = True
                            End Select
                    End Select
                End If
            End If
        Loop
        Do While intIndex > intBlockIndex AndAlso _sbaStatusBlocks(intIndex).intValidity <> CDSValidityTags.Invalid
            intIndex -= 1
        Loop
        Return intIndex
    End Function

    ''' <summary>
    ''' Total hours in Invalid blocks from intStartBlockIndex to intEndBlockIndex inclusive,
    ''' with both ends clamped to the array. Example: blocks Invalid 3, Good 5, Invalid 2 taken
    ''' over 0 to 2 give 5. A start past the end gives 0, and the zero-size fallback block adds
    ''' nothing.
    ''' </summary>
    Private Function FindInvalidCount(ByVal intStartBlockIndex As Integer, ByVal intEndBlockIndex As Integer) As Integer
        Dim intReturn As Integer, intIndex As Integer
        If intStartBlockIndex < 0 Then intStartBlockIndex = 0
        If intEndBlockIndex >= _sbaStatusBlocks.Length Then intEndBlockIndex = _sbaStatusBlocks.Length - 1
        intReturn = 0
        For intIndex = intStartBlockIndex To intEndBlockIndex
            If _sbaStatusBlocks(intIndex).intValidity = CDSValidityTags.Invalid Then intReturn += _sbaStatusBlocks(intIndex).intBlockSize
        Next
        Return intReturn
    End Function

End Class
