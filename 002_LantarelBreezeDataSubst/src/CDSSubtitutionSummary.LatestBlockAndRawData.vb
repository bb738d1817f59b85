#Region " --- Using --- "

Imports Lantarel.Breeze.Base

#End Region

Partial Public Class CDSSubtitutionSummary

    'Load, Fuel, MPC, and calculated data are retrieved from these objects.


#Region " LastBlockIsIncomplete Function"

    ''' -----------------------------------------------------------------------------
    ''' <summary>Determines if the last status block is incomplete</summary>
    ''' <returns>True if the last status block is incomplete.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function LastBlockIsIncomplete() As Boolean

        Dim intLast As Integer
        Dim dteTest As Date

        Dim Hour As Integer
        Dim Day As Integer
        Dim Month As Integer

        ' Never changes, so every path that reaches a return of this value reports the last
        ' block as incomplete (True).
        Dim blnIsIncomplete As Boolean
        blnIsIncomplete = True


        ' When this is False, intLast stays 0 and the empty-array check is skipped, so block 0
        ' is read directly.
        If UseRawDataSetup() Then
            intLast = _sbaStatusBlocks.Length - 1
            ' With no blocks there is nothing to close, so the data is reported as incomplete.
            If intLast < 0 Then 'No data
                Return True
            End If
        End If

        'The last Op hour block must end with one of the following
        '    * Concurrency with one or more lower precedence hours.
        '    * The beginning of the year (Q1).
        '    * The end of the CD quarter (Q2, Q3, Q4) or does not end in the data period which ends in a quarter.
        '    * The end of the data period.

        Dim enumLastBlock As CDSDefs.CDSValidityTags

        ' Concentration-type rules need a closing event for the last block. Fuel and
        ' replace-with-max rules are always reported complete.
        Select Case _intSubRule
            Case CDSDefs.CDSSubstitutionRules.StandardNOx, CDSDefs.CDSSubstitutionRules.StandardSO2, CDSDefs.CDSSubstitutionRules.StandardO2, CDSDefs.CDSSubstitutionRules.CoFireNOx, CDSDefs.CDSSubstitutionRules.NonCoFireNOx, CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, CDSDefs.CDSSubstitutionRules.CoFireSO2, CDSDefs.CDSSubstitutionRules.NonCoFireSO2, CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, CDSDefs.CDSSubstitutionRules.OpBinNOx, CDSDefs.CDSSubstitutionRules.NonOpBinNOx, CDSDefs.CDSSubstitutionRules.COFireO2, CDSDefs.CDSSubstitutionRules.NonCoFireO2, CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2, CDSDefs.CDSSubstitutionRules.StandardHg
                enumLastBlock = _sbaStatusBlocks(intLast).intValidity
                Select Case enumLastBlock
                    Case CDSDefs.CDSValidityTags.Good
                        'True for valid block.
                        Return False
                    Case CDSDefs.CDSValidityTags.Down
                        'Determines if the last block ends on the beginning of the year.
                        'If so, ends with a valid closing event.
                        dteTest = _mdaRawData.IndexToDate(_sbaStatusBlocks(intLast).intStartIndex + _sbaStatusBlocks(intLast).intBlockSize)
                        Hour = dteTest.Hour
                        Day = dteTest.Day
                        Month = dteTest.Month
                        ' A block ending exactly at midnight on the first of January, April,
                        ' July or October ends on a quarter boundary, and that counts as a
                        ' valid closing event.
                        If Hour = 0 AndAlso Day = 1 Then
                            Select Case Month
                                Case 1, 4, 7, 10 'Q1, Q2, Q3, Q4
                                    Return False
                                ' A May 1 midnight boundary closes a block only for the
                                ' ozone-season rules. For every other rule it falls through to
                                ' the trailing-downtime test.
                                Case 5 ' May 1 vs May 31.
                                    Select Case _intSubRule
                                        Case CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2
                                            Return False
                                    End Select
                            End Select
                        End If

                        'Test for contiguous down time ending on end of the data period.
                        While intLast > 0 AndAlso _sbaStatusBlocks(intLast).intValidity = CDSDefs.CDSValidityTags.Down
                            intLast -= 1
                        End While

                        ' A Good block, or downtime all the way back to the first block, means
                        ' the trailing downtime is not an unfinished operating period.
                        Select Case _sbaStatusBlocks(intLast).intValidity
                            Case CDSDefs.CDSValidityTags.Good, CDSDefs.CDSValidityTags.Down
                                'incomplete ops follow down block.  Data period end NOT
                                ' at the end of a quarter. Last block is NOT incomplete.
                                Return False
                            ' Downtime that follows an Invalid block means that invalid period
                            ' has no closing event yet.
                            Case CDSDefs.CDSValidityTags.Invalid
                                'Before end of dup period, incomplete hour present.
                                Return True
                        End Select

                    ' Uses the same end-position and quarter-boundary test as the Down case,
                    ' including the May rule for ozone-season rules.
                    Case CDSDefs.CDSValidityTags.Invalid
                        'Determines if the last block ends on the beginning of the year.
                        'If so, ends with a valid closing event.
                        dteTest = _mdaRawData.IndexToDate(_sbaStatusBlocks(intLast).intStartIndex + _sbaStatusBlocks(intLast).intBlockSize)
                        Hour = dteTest.Hour
                        Day = dteTest.Day
                        Month = dteTest.Month
                        If Hour = 0 AndAlso Day = 1 Then
                            Select Case Month
                                Case 1, 4, 7, 10 'Q1, Q2, Q3, Q4
                                    Return False
                                Case 5 ' May 1 vs May 31.
                                    Select Case _intSubRule
                                        Case CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2
                                            Return False
                                    End Select
                            End Select
                        End If

                        'All else, the last untested block is an incomplete block.
                        Return True

                End Select

            ' These rules never need a closing event for the last block.
            Case CDSDefs.CDSSubstitutionRules.StandardFuel, CDSDefs.CDSSubstitutionRules.ReplaceWithMax, CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel, CDSDefs.CDSSubstitutionRules.OpBinFuel, CDSDefs.CDSSubstitutionRules.NonOpBinFuel
                Return False
            ' Any rule not listed above is reported as incomplete.
            Case Else
                'Should not execute.
                Return blnIsIncomplete

        End Select

        ' Reached only when the validity value is none of Good, Down or Invalid.
        Return blnIsIncomplete

    End Function

#End Region

#Region " NeedsDataAfterLatest Function"

    ''' -----------------------------------------------------------------------------
    ''' <summary>Determines if need to populate data after latest to complete a block.</summary>
    ''' <returns>True if the last status block is incomplete.</returns>
    Public Function NeedsDataAfterLatest() As Boolean

        Dim intLast As Integer

        Select Case _intSubRule
            Case CDSDefs.CDSSubstitutionRules.StandardNOx, CDSDefs.CDSSubstitutionRules.StandardSO2, CDSDefs.CDSSubstitutionRules.StandardO2, CDSDefs.CDSSubstitutionRules.CoFireNOx, CDSDefs.CDSSubstitutionRules.NonCoFireNOx, CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, CDSDefs.CDSSubstitutionRules.CoFireSO2, CDSDefs.CDSSubstitutionRules.NonCoFireSO2, CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, CDSDefs.CDSSubstitutionRules.OpBinNOx, CDSDefs.CDSSubstitutionRules.NonOpBinNOx, CDSDefs.CDSSubstitutionRules.COFireO2, CDSDefs.CDSSubstitutionRules.NonCoFireO2, CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2, CDSDefs.CDSSubstitutionRules.StandardHg

                ' Unlike LastBlockIsIncomplete, this always checks for an empty block list
                ' first. No blocks means later data is needed.
                intLast = _sbaStatusBlocks.Length - 1
                If intLast < 0 Then 'No data
                    Return True
                End If

                'The last Op hour block must end with one of the following
                '    * Concurrency with one or more lower precedence hours.
                '    * The beginning of the year (Q1).
                '    * The end of the data period.

                Dim enumLastBlock As CDSDefs.CDSValidityTags
                Dim dteTest As Date
                Dim Hour As Integer
                Dim Day As Integer
                Dim Month As Integer
                'Last block better be invalid, we will check if down is valid, first.

                While intLast > 0 AndAlso _sbaStatusBlocks(intLast).intValidity = CDSDefs.CDSValidityTags.Down
                    intLast -= 1
                End While

                enumLastBlock = _sbaStatusBlocks(intLast).intValidity
                Select Case enumLastBlock
                    ' A Good block, or downtime reaching back to the first block, needs
                    ' nothing after the latest data.
                    Case CDSDefs.CDSValidityTags.Good, CDSDefs.CDSValidityTags.Down
                        'True for valid block or non-data period ending downtime.
                        Return False
                    Case CDSDefs.CDSValidityTags.Invalid
                        'Determines if the last invalid block ends on the beginning of the year.
                        'If so, ends with a valid closing event.
                        dteTest = _mdaRawData.IndexToDate(_sbaStatusBlocks(intLast).intStartIndex + _sbaStatusBlocks(intLast).intBlockSize)
                        Hour = dteTest.Hour
                        Day = dteTest.Day
                        Month = dteTest.Month
                        If Hour = 0 AndAlso Day = 1 Then
                            ' Only the four quarter starts count here. There is no May 1
                            ' exception for ozone-season rules in this function.
                            Select Case Month
                                Case 1, 4, 7, 10 'Q1, Q2, Q3, Q4
                                    Return False
                            End Select
                        End If
                        ' An Invalid block that does not end on a quarter start needs data
                        ' after the latest reading to be closed.
                        Return True
                End Select

            ' Rules not listed in either case fall out of the Select and return the default
            ' False.
            Case CDSDefs.CDSSubstitutionRules.StandardFuel, CDSDefs.CDSSubstitutionRules.ReplaceWithMax, CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel, CDSDefs.CDSSubstitutionRules.OpBinFuel, CDSDefs.CDSSubstitutionRules.NonOpBinFuel
                Return False
        End Select

    End Function

#End Region

#Region " AddRawData Function "

    ''' -----------------------------------------------------------------------------
    ''' <summary>Adds Raw Data (not load related for NOX) and calculates Status Block(s).</summary>
    ''' <returns>            True or false for success.</returns>
    ''' <remarks>
    ''' <para>Options include:</para>
    ''' <list type="bullet">
    ''' <item>AddRawData(raw data array, raw MPC/FuelMax array)</item>
    ''' </list>
    ''' <para>Restrictions include:</para>
    ''' <list type="bullet">
    ''' <item> - SO2 and O2 only allowed, NOx, Opacity and HG not allowed.</item>
    ''' </list>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function AddRawData(ByVal mdaData As CDSMonitorDataArray, ByVal mdaMPCs As CDSMonitorDataArray) As Boolean

        Dim blnSuccess As Boolean = False

        Select Case _intSubRule
            Case CDSDefs.CDSSubstitutionRules.StandardSO2, _
                CDSDefs.CDSSubstitutionRules.StandardO2, _
                    CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, _
                        CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2, _
                            CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, _
                                    CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2, _
                                        CDSDefs.CDSSubstitutionRules.ReplaceWithMax, _
                                    CDSDefs.CDSSubstitutionRules.StandardHg, _
                                        CDSDefs.CDSSubstitutionRules.NonOpBinNOx, _
                                        CDSDefs.CDSSubstitutionRules.NonOpBinFuel

                Dim blnValidInput As Boolean = True

                ' The raw data and the MPC series are merged slot by slot, so they must agree
                ' on start time, interval and count. On a mismatch nothing is merged and the
                ' blocks are not recalculated.
                If mdaData.StartTime <> mdaMPCs.StartTime OrElse _
                   mdaData.SecondsInterval <> mdaMPCs.SecondsInterval OrElse _
                   mdaData.DataCount <> mdaMPCs.DataCount Then
                    blnValidInput = False
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawData", "CDS-S010", "Setup of input arrays are inconsistent." & _
                        "  Data Start: " & mdaData.StartTime & " Count: " & mdaData.DataCount & " Interval: " & mdaData.SecondsInterval & _
                        ".  MPC Start: " & mdaMPCs.StartTime & " Count: " & mdaMPCs.DataCount & " Interval: " & mdaMPCs.SecondsInterval & ".")
                End If

                If blnValidInput Then
                    ' The first accepted call creates the stored arrays with the first input's
                    ' timing. Later calls merge into these same arrays and do not resize them.
                    If _mdaRawData Is Nothing Then
                        _mdaRawData = New CDSMonitorDataArray(mdaData.StartTime, mdaData.SecondsInterval, mdaData.DataCount, "")
                        ' This discards any earlier fuel-max entries and leaves a single
                        ' element.
                        ReDim _mdaaFuelMaxes(0)
                        _mdaaFuelMaxes(0) = New CDSMonitorDataArray(mdaMPCs.StartTime, mdaMPCs.SecondsInterval, mdaMPCs.DataCount, "")
                    End If

                    'Now the merge should pass.  Going to exit the check at those in the rules list.
                    blnSuccess = _mdaRawData.MergeDataArrays(mdaData)
                    ' And is used instead of AndAlso so the MPC merge still runs when the raw
                    ' merge fails.
                    blnSuccess = blnSuccess And _mdaaFuelMaxes(0).MergeDataArrays(mdaMPCs)

                    If Not blnSuccess Then
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, _
                                        "SubSummary: AddRawData", _
                                        "CDS-S011", "Data merge not successful." & _
                                                    "  Data Start: " & mdaData.StartTime & "Count: " & _
                                                    mdaData.DataCount & ".  MPC Start: " & mdaMPCs.StartTime & " Count: " & _
                                                    mdaMPCs.DataCount & ".")
                    End If

                    'Calculate the status blocks.
                    RecalculateStatusBlocks(-1)
                End If

            ' The message names the Add method that matches the rule. The call returns False
            ' and leaves the stored data unchanged.
            Case Else
                blnSuccess = False
                Dim strErrMsg As String = "Invalid procedure call for substitution type enumeration.  "
                Select Case _intSubRule
                    Case CDSDefs.CDSSubstitutionRules.StandardNOx, _
                            CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, _
                                CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, _
                                    CDSDefs.CDSSubstitutionRules.OpBinNOx
                        strErrMsg &= "NOx not supported. Call AddRawLoadData() instead."
                    Case CDSDefs.CDSSubstitutionRules.StandardFuel, _
                            CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel, _
                                CDSDefs.CDSSubstitutionRules.OpBinFuel
                        strErrMsg &= "Fuel not supported. Call AddRawLoadFuelData() or AddRawLoadData() instead."
                    Case CDSDefs.CDSSubstitutionRules.CoFireNOx, _
                            CDSDefs.CDSSubstitutionRules.NonCoFireNOx
                        strErrMsg &= "Fuel Specific NOx not supported. Call AddRawLoadFuelData() instead."
                    Case CDSDefs.CDSSubstitutionRules.CoFireSO2, _
                            CDSDefs.CDSSubstitutionRules.NonCoFireSO2
                        strErrMsg &= "Fuel Specific SO2 not supported. Call AddRawFuelData() instead."
                    Case CDSDefs.CDSSubstitutionRules.COFireO2, _
                            CDSDefs.CDSSubstitutionRules.NonCoFireO2
                        strErrMsg &= "Fuel Specific O2 not supported. Call AddRawFuelData() instead."
                End Select
                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawData", "CDS-S012", strErrMsg)
        End Select

        Return blnSuccess

    End Function

#End Region

#Region " AddRawLoadData Function "

    ''' -----------------------------------------------------------------------------
    ''' <summary>Adds raw load related data and calculates Status Block(s).</summary>
    ''' <returns>            True or false for success.</returns>
    ''' <remarks>
    ''' <para>Options include:</para>
    ''' <list type="bullet">
    ''' <item>AddRawLoadData(raw data array, raw MPC/FuelMax array)</item>
    ''' </list>
    ''' <para>Restrictions include:</para>
    ''' <list type="bullet">
    ''' <item>- Call this method only for NOx and Opacity substitution
    ''' can not use this for SO2</item>
    ''' </list>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function AddRawLoadData(ByVal mdaData As CDSMonitorDataArray, ByVal mdaMPCs As CDSMonitorDataArray, ByVal mdaLoad As CDSMonitorDataArray) As Boolean
        ' Passing Nothing for both extra series leaves the max-controlled path switched off.
        Return AddDataWithAddonControlStatus(mdaData, mdaMPCs, mdaLoad, Nothing, Nothing)
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>Adds raw load related data and calculates Status Block(s).</summary>
    ''' <returns>            True or false for success.</returns>
    ''' <remarks>
    ''' <para>Options include:</para>
    ''' <list type="bullet">
    ''' <item>AddRawLoadData(raw data array, raw MPC/FuelMax array)</item>
    ''' </list>
    ''' <para>Restrictions include:</para>
    ''' <list type="bullet">
    ''' <item>- Call this method only for NOx and Opacity substitution
    ''' can not use this for SO2</item>
    ''' </list>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function AddDataWithAddonControlStatus _
        ( _
            ByVal mdaData As CDSMonitorDataArray, _
            ByVal mdaMPCs As CDSMonitorDataArray, _
            ByVal mdaLoad As CDSMonitorDataArray, _
            ByVal mdaMaxControlledValues As CDSMonitorDataArray, _
            ByVal mdaAddOnControlsStatus As CDSMonitorDataArray _
        ) _
        As Boolean

        Dim blnUseMaxControlled As Boolean = False

        Dim blnValidInput As Boolean
        Dim blnSuccess As Boolean = False

        'Only support this method's functionality for NOx and Opacity
        Select Case _intSubRule

            ' Only load-based rules are accepted here. Load data must be supplied on every
            ' call because it is merged unconditionally.
            Case CDSDefs.CDSSubstitutionRules.StandardNOx, _
                    CDSDefs.CDSSubstitutionRules.StandardFuel, _
                        CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, _
                            CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, _
                                CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel, _
                                    CDSDefs.CDSSubstitutionRules.OpBinNOx, _
                                        CDSDefs.CDSSubstitutionRules.OpBinFuel

                blnValidInput = True

                If mdaData.StartTime <> mdaMPCs.StartTime OrElse _
                   mdaData.SecondsInterval <> mdaMPCs.SecondsInterval OrElse _
                   mdaData.DataCount <> mdaMPCs.DataCount Then
                    blnValidInput = False
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadData", "CDS-S013", "Setup of input arrays are inconsistent." & _
                        "  Data Start: " & mdaData.StartTime & " Count: " & mdaData.DataCount & " Interval: " & mdaData.SecondsInterval & _
                        ".  MPC Start: " & mdaMPCs.StartTime & " Count: " & mdaMPCs.DataCount & " Interval: " & mdaMPCs.SecondsInterval & ".")
                End If

                If blnValidInput Then
                    ' The load series is checked only after the MPC check passes, so at most
                    ' one of these two errors is raised.
                    If mdaData.StartTime <> mdaLoad.StartTime OrElse _
                       mdaData.SecondsInterval <> mdaLoad.SecondsInterval OrElse _
                       mdaData.DataCount <> mdaLoad.DataCount Then
                        blnValidInput = False
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadData", "CDS-S014", "Setup of input arrays are inconsistent." & _
                            "  Data Start: " & mdaData.StartTime & " Count: " & mdaData.DataCount & " Interval: " & mdaData.SecondsInterval & _
                            ".  Load Start: " & mdaLoad.StartTime & " Count: " & mdaLoad.DataCount & " Interval: " & mdaLoad.SecondsInterval & ".")
                    End If
                End If

                ' Max-controlled values and add-on control status are used only under
                ' StandardNOx, and only when both series are supplied. For any other rule they
                ' are ignored without a message.
                If blnValidInput AndAlso _
                       Me._intSubRule = CDSDefs.CDSSubstitutionRules.StandardNOx AndAlso _
                       mdaMaxControlledValues IsNot Nothing AndAlso _
                       mdaAddOnControlsStatus IsNot Nothing Then

                    'try to use operating parameters when checking whether or not new or updated data allows
                    'status block to extend its end.
                    blnUseMaxControlled = True

                    ' A timing mismatch in either extra series rejects the whole call, not
                    ' just the max-controlled part. Both checks run, so both errors can be
                    ' raised.
                    If mdaData.StartTime <> mdaMaxControlledValues.StartTime OrElse _
                       mdaData.SecondsInterval <> mdaMaxControlledValues.SecondsInterval OrElse _
                       mdaData.DataCount <> mdaMaxControlledValues.DataCount Then
                        blnValidInput = False
                        blnUseMaxControlled = False
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadData", "CDS-S096", "Setup of input arrays are inconsistent." & _
                            "  Data Start: " & mdaData.StartTime & " Count: " & mdaData.DataCount & " Interval: " & mdaData.SecondsInterval & _
                            ".  MEC/MCR Start: " & mdaMaxControlledValues.StartTime & " Count: " & mdaMaxControlledValues.DataCount & " Interval: " & mdaMaxControlledValues.SecondsInterval & ".")
                    End If

                    If mdaData.StartTime <> mdaAddOnControlsStatus.StartTime OrElse _
                       mdaData.SecondsInterval <> mdaAddOnControlsStatus.SecondsInterval OrElse _
                       mdaData.DataCount <> mdaAddOnControlsStatus.DataCount Then
                        blnValidInput = False
                        blnUseMaxControlled = False
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadData", "CDS-S097", "Setup of input arrays are inconsistent." & _
                            "  Data Start: " & mdaData.StartTime & " Count: " & mdaData.DataCount & " Interval: " & mdaData.SecondsInterval & _
                            ".  Add-on Controls Status Start: " & mdaAddOnControlsStatus.StartTime & " Count: " & mdaAddOnControlsStatus.DataCount & " Interval: " & mdaAddOnControlsStatus.SecondsInterval & ".")
                    End If
                End If

                If blnValidInput Then
                    ' The load array, like the raw and MPC arrays, is created only on the
                    ' first accepted call.
                    If _mdaRawData Is Nothing Then
                        _mdaRawData = New CDSMonitorDataArray(mdaData.StartTime, mdaData.SecondsInterval, mdaData.DataCount, "")
                        ReDim _mdaaFuelMaxes(0)
                        _mdaaFuelMaxes(0) = New CDSMonitorDataArray(mdaMPCs.StartTime, mdaMPCs.SecondsInterval, mdaMPCs.DataCount, "")
                        _mdaLoadData = New CDSMonitorDataArray(mdaLoad.StartTime, mdaLoad.SecondsInterval, mdaLoad.DataCount, "")
                    End If

                    If blnUseMaxControlled Then

                        ' These arrays are created on the first call that supplies
                        ' max-controlled data, which may come after the first accepted call.
                        ' They take the stored raw data's span, so their indexes match it.
                        If _mdaMaxControlledValues Is Nothing Then
                            _mdaMaxControlledValues = New CDSMonitorDataArray(_mdaRawData.StartTime, _mdaRawData.SecondsInterval, _mdaRawData.DataCount, "")
                        End If

                        If _mdaAddOnControlsStatus Is Nothing Then
                            _mdaAddOnControlsStatus = New CDSMonitorDataArray(_mdaRawData.StartTime, _mdaRawData.SecondsInterval, _mdaRawData.DataCount, "")
                        End If
                    End If

                    'Now the merge should pass.  Going to exit the check at those in the rules list.
                    blnSuccess = _mdaRawData.MergeDataArrays(mdaData)
                    blnSuccess = blnSuccess And _mdaaFuelMaxes(0).MergeDataArrays(mdaMPCs)
                    ' Non-short-circuit And makes every merge run regardless of earlier
                    ' results. The returned flag is False if any one of them failed.
                    blnSuccess = blnSuccess And _mdaLoadData.MergeDataArrays(mdaLoad)

                    ' The extra series are merged only when both passed their timing checks
                    ' and the rule is StandardNOx.
                    If blnUseMaxControlled Then
                        blnSuccess = blnSuccess And _mdaMaxControlledValues.MergeDataArrays(mdaMaxControlledValues)
                        blnSuccess = blnSuccess And _mdaAddOnControlsStatus.MergeDataArrays(mdaAddOnControlsStatus)
                    End If

                    ' The message lists the raw, MPC and load timing but not the extra series,
                    ' even when one of those merges failed.
                    If Not blnSuccess Then
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, _
                                        "SubSummary: AddRawLoadData", _
                                        "CDS-S015", "Data merge not successful." & _
                                                    "  Data Start: " & mdaData.StartTime & " Count: " & _
                                                    mdaData.DataCount & ".  MPC Start: " & mdaMPCs.StartTime & " Count: " & _
                                                    mdaMPCs.DataCount & ".  Load Start: " & mdaLoad.StartTime & " Count: " & _
                                                    mdaLoad.DataCount & ".")
                    End If

                    'Calculate the status blocks.
                    RecalculateStatusBlocks(-1)
                End If

            ' Rejected rules raise CDS-S016, return False and leave all stored arrays and
            ' status blocks as they were.
            Case Else
                blnSuccess = False
                Dim strErrMsg As String = "Invalid procedure call for substitution type enumeration.  "
                Select Case _intSubRule
                    Case CDSDefs.CDSSubstitutionRules.StandardSO2, _
                                    CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, _
                                        CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2
                        strErrMsg &= "SO2 not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.StandardO2, _
                            CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, _
                                CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2
                        strErrMsg &= "Standard O2 not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.StandardHg
                        strErrMsg &= "Hg not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.NonOpBinNOx
                        strErrMsg &= "Non-operational bin NOx not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.ReplaceWithMax
                        strErrMsg &= "Replace with Max requires not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.CoFireNOx, _
                            CDSDefs.CDSSubstitutionRules.NonCoFireNOx
                        strErrMsg &= "Fuel Specific NOx not supported. Call AddRawLoadFuelData() instead."
                    Case CDSDefs.CDSSubstitutionRules.CoFireSO2, _
                            CDSDefs.CDSSubstitutionRules.NonCoFireSO2
                        strErrMsg &= "Fuel Specific SO2 not supported. Call AddRawFuelData() instead."
                    Case CDSDefs.CDSSubstitutionRules.NonOpBinFuel
                        strErrMsg &= "Non-operational bin Fuel not supported. Call AddRawData(), AddFuelData(), or AddRawFuelData() instead."
                End Select
                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadData", "CDS-S016", strErrMsg)
        End Select

        Return blnSuccess

    End Function

#End Region

End Class
