' Checks the setup a substitution summary holds before substitute values are computed. It covers
' whether the data arrays line up, whether the requested range ends in usable data, and whether
' availability input covers the request. Each check reads shared fields: the rule in _intSubRule,
' the raw, load, fuel and maximum arrays, the status blocks, and the availability package or
' summary. Problems are reported through CDSMessageRaising under the "SubSummary: GetSubValues"
' source, and an error is always followed by a False result. Arrays count as aligned when their
' start times are within three seconds of each other and their DataCount values are equal.
Imports Lantarel.Breeze.DataSubst.CDSSubstitutionClasses
Imports Lantarel.Breeze.DataSubst.CDSDefs
Imports Lantarel.Breeze.DataSubst.CDSAvailabilityClassses


Partial Public Class CDSSubtitutionSummary

#Region "Checking"

    ''' <summary>
    ''' Confirms that the arrays the current rule reads are aligned. The start times must be within
    ''' 3 seconds (10:00:00 against 10:00:02 passes, against 10:00:04 fails) and the counts must be
    ''' identical. Only element 0 of the fuel and maximum arrays is compared. blnUseRawData chooses
    ''' whether the emission array or the first fuel array is the reference for the fuel-based
    ''' rules. Rules named in no case fall through to True.
    ''' </summary>
    Private Function CheckDataArraySetups(ByVal blnUseRawData As Boolean) As Boolean
        Select Case _intSubRule
            Case CDSSubstitutionRules.StandardSO2, CDSSubstitutionRules.StandardO2, CDSSubstitutionRules.ReplaceWithMax, _
                 CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneNonOzoneSO2, CDSSubstitutionRules.NonOpBinNOx, _
                 CDSSubstitutionRules.OzoneOnlyO2, CDSSubstitutionRules.OzoneNonOzoneO2, CDSSubstitutionRules.StandardHg
                ' These rules check raw data against the first maximum array only; load and fuel
                ' alignment are not examined for them.
                If Math.Abs(_mdaRawData.StartTime.Subtract(_mdaaFuelMaxes(0).StartTime).TotalSeconds) > 3 OrElse _
                    _mdaRawData.DataCount <> _mdaaFuelMaxes(0).DataCount Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S048", _
                            "MPC setup inconsistencies.  Data Start: " & _mdaRawData.StartTime & " Count: " & _mdaRawData.DataCount & ".  " & _
                            "MPC Start: " & _mdaaFuelMaxes(0).StartTime & " Count: " & _mdaaFuelMaxes(0).DataCount & ".")
                    Return False
                End If
            ' NOx rules check two pairs, raw against maxima and then raw against load, and return
            ' at the first mismatch, so only one error is raised per call.
            Case CDSSubstitutionRules.StandardNOx, CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OzoneNonOzoneNOx, CDSSubstitutionRules.OpBinNOx
                If Math.Abs(_mdaRawData.StartTime.Subtract(_mdaaFuelMaxes(0).StartTime).TotalSeconds) > 3 OrElse _
                    _mdaRawData.DataCount <> _mdaaFuelMaxes(0).DataCount Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S049", _
                            "MPC setup inconsistencies.  Data Start: " & _mdaRawData.StartTime & " Count: " & _mdaRawData.DataCount & ".  " & _
                            "MPC Start: " & _mdaaFuelMaxes(0).StartTime & " Count: " & _mdaaFuelMaxes(0).DataCount & ".")
                    Return False
                End If
                ' This load check runs only after the maxima check passed, so an S050 error
                ' implies the raw and maximum arrays already agree.
                If Math.Abs(_mdaRawData.StartTime.Subtract(_mdaLoadData.StartTime).TotalSeconds) > 3 OrElse _
                    _mdaRawData.DataCount <> _mdaLoadData.DataCount Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S050", _
                            "Data merge setup inconsistencies.  NOx requires Emission and Load data.  Data Start: " & _mdaRawData.StartTime & _
                            " Count: " & _mdaRawData.DataCount & ".  Load Start: " & _mdaLoadData.StartTime & " Count: " & _mdaLoadData.DataCount & ".")
                    Return False
                End If
            Case CDSSubstitutionRules.StandardFuel, CDSSubstitutionRules.CoFireNOx, CDSSubstitutionRules.NonCoFireNOx, _
                    CDSSubstitutionRules.OzoneOnlyFuel, CDSSubstitutionRules.OpBinFuel
                ' With raw data as the reference, every path through this block either returns
                ' False or leaves the outer Select through Exit Select. The fuel-versus-maxima and
                ' fuel-versus-load checks further down therefore run only when blnUseRawData is
                ' False.
                If blnUseRawData Then
                    If Math.Abs(_mdaRawData.StartTime.Subtract(_mdaaFuelMaxes(0).StartTime).TotalSeconds) > 3 OrElse _
                         _mdaRawData.DataCount <> _mdaaFuelMaxes(0).DataCount Then
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S051", _
                                "MPC setup inconsistencies.  Data Start: " & _mdaRawData.StartTime & " Count: " & _mdaRawData.DataCount & ".  " & _
                                "MPC Start: " & _mdaaFuelMaxes(0).StartTime & " Count: " & _mdaaFuelMaxes(0).DataCount & ".")
                        Return False
                    End If
                    If Math.Abs(_mdaRawData.StartTime.Subtract(_mdaLoadData.StartTime).TotalSeconds) > 3 OrElse _
                                        _mdaRawData.DataCount <> _mdaLoadData.DataCount Then
                        ' Only StandardFuel, OzoneOnlyFuel, CoFireNOx and NonCoFireNOx have a
                        ' message here; for OpBinFuel no message is raised, yet False is still
                        ' returned below.
                        Select Case _intSubRule
                            Case CDSSubstitutionRules.StandardFuel, CDSSubstitutionRules.OzoneOnlyFuel
                                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S052", _
                                    "Data merge setup inconsistencies.  Fuel requires Emission, Load, and Fuel data.  Data Start: " & _mdaRawData.StartTime & _
                                    " Count: " & _mdaRawData.DataCount & ".  Load Start: " & _mdaLoadData.StartTime & " Count: " & _mdaLoadData.DataCount & ".")
                            Case CDSSubstitutionRules.CoFireNOx, CDSSubstitutionRules.NonCoFireNOx
                                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S053", _
                                    "Data merge setup inconsistencies.  Fuel specific NOx requires Emission, Load, and Fuel data.  Data Start: " & _mdaRawData.StartTime & _
                                    " Count: " & _mdaRawData.DataCount & ".  Load Start: " & _mdaLoadData.StartTime & " Count: " & _mdaLoadData.DataCount & ".")
                        End Select
                        Return False
                    End If

                    ' With no defined fuels the fuel array is not compared at all; Exit Select
                    ' leaves the outer Select and the function returns True.
                    If _intDefinedFuelCount = 0 Then Exit Select
                    ' A fuel array aligned with the raw data also ends the checks with True, so
                    ' reaching the next Select means fuels exist and are misaligned.
                    If Math.Abs(_mdaaFuelData(0).StartTime.Subtract(_mdaRawData.StartTime).TotalSeconds) <= 3 AndAlso _
                        _mdaaFuelData(0).DataCount = _mdaRawData.DataCount Then Exit Select

                    ' As above, OpBinFuel matches neither case and returns False without a
                    ' message.
                    Select Case _intSubRule
                        Case CDSSubstitutionRules.StandardFuel, CDSSubstitutionRules.OzoneOnlyFuel
                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S054", _
                                "Data merge setup inconsistencies.  Fuel requires Emission, Load, and Fuel data.  Data Start: " & _mdaRawData.StartTime & _
                                " Count: " & _mdaRawData.DataCount & ".  Fuel Start: " & _mdaaFuelData(0).StartTime & " Count: " & _mdaaFuelData(0).DataCount & ".")
                        Case CDSSubstitutionRules.CoFireNOx, CDSSubstitutionRules.NonCoFireNOx
                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S055", _
                                "Data merge setup inconsistencies.  Fuel Specific NOx requires Emission, Load, and Fuel data.  Data Start: " & _mdaRawData.StartTime & _
                                " Count: " & _mdaRawData.DataCount & ".  Fuel Start: " & _mdaaFuelData(0).StartTime & " Count: " & _mdaaFuelData(0).DataCount & ".")
                    End Select
                    Return False
                End If

                ' Reached only when blnUseRawData is False: the first fuel array becomes the
                ' reference and must align with both the first maximum array and the load data.
                If Math.Abs(_mdaaFuelData(0).StartTime.Subtract(_mdaaFuelMaxes(0).StartTime).TotalSeconds) > 3 OrElse _
                    _mdaaFuelData(0).DataCount <> _mdaaFuelMaxes(0).DataCount Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S056", _
                            "MPC setup inconsistencies.  Data Start: " & _mdaaFuelData(0).StartTime & " Count: " & _mdaaFuelData(0).DataCount & ".  " & _
                            "MPC Start: " & _mdaaFuelMaxes(0).StartTime & " Count: " & _mdaaFuelMaxes(0).DataCount & ".")
                    Return False
                End If
                If Math.Abs(_mdaaFuelData(0).StartTime.Subtract(_mdaLoadData.StartTime).TotalSeconds) > 3 OrElse _
                    _mdaaFuelData(0).DataCount <> _mdaLoadData.DataCount Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S057", _
                            "Data merge setup inconsistencies.  Fuel requires Fuel and Load data.  " & _
                            "Load Start: " & _mdaLoadData.StartTime & " Count: " & _mdaLoadData.DataCount & ".  " & _
                            "Fuel Start: " & _mdaaFuelData(0).StartTime & " Count: " & _mdaaFuelData(0).DataCount & ".")
                    Return False
                End If

            ' This group involves no load data, so only maxima and fuel alignment are checked.
            Case CDSSubstitutionRules.CoFireSO2, CDSSubstitutionRules.NonCoFireSO2, CDSSubstitutionRules.NonOpBinFuel, _
                 CDSSubstitutionRules.COFireO2, CDSSubstitutionRules.NonCoFireO2
                If blnUseRawData Then
                    ' Raw data must first align with the first maximum array before fuel data are
                    ' considered.
                    If Math.Abs(_mdaRawData.StartTime.Subtract(_mdaaFuelMaxes(0).StartTime).TotalSeconds) > 3 OrElse _
                         _mdaRawData.DataCount <> _mdaaFuelMaxes(0).DataCount Then
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S058", _
                                "MPC setup inconsistencies.  Data Start: " & _mdaRawData.StartTime & " Count: " & _mdaRawData.DataCount & ".  " & _
                                "MPC Start: " & _mdaaFuelMaxes(0).StartTime & " Count: " & _mdaaFuelMaxes(0).DataCount & ".")
                        Return False
                    End If
                    ' Same early exit as the fuel group: no defined fuels, or fuel data aligned
                    ' with raw data, ends the checks with True.
                    If _intDefinedFuelCount = 0 Then Exit Select
                    If Math.Abs(_mdaaFuelData(0).StartTime.Subtract(_mdaRawData.StartTime).TotalSeconds) <= 3 AndAlso _
                        _mdaaFuelData(0).DataCount = _mdaRawData.DataCount Then Exit Select

                    ' Misaligned fuel data with fuels defined fails with one shared message for
                    ' every rule in this group.
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S059", _
                        "Data merge setup inconsistencies.  Fuel Specific SO2/O2 requires Emission and Fuel data.  Data Start: " & _mdaRawData.StartTime & _
                        " Count: " & _mdaRawData.DataCount & ".  Fuel Start: " & _mdaaFuelData(0).StartTime & " Count: " & _mdaaFuelData(0).DataCount & ".")
                    Return False
                End If

                ' Reached only without raw data; the first fuel array must then match the first
                ' maximum array.
                If Math.Abs(_mdaaFuelData(0).StartTime.Subtract(_mdaaFuelMaxes(0).StartTime).TotalSeconds) > 3 OrElse _
                    _mdaaFuelData(0).DataCount <> _mdaaFuelMaxes(0).DataCount Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S088", _
                            "MPC setup inconsistencies.  Data Start: " & _mdaaFuelData(0).StartTime & " Count: " & _mdaaFuelData(0).DataCount & ".  " & _
                            "MPC Start: " & _mdaaFuelMaxes(0).StartTime & " Count: " & _mdaaFuelMaxes(0).DataCount & ".")
                    Return False
                End If

                If _intDefinedFuelCount <> 0 Then
                    If Math.Abs(_mdaaFuelData(0).StartTime.Subtract(_mdaaFuelData(0).StartTime).TotalSeconds) > 3 OrElse _
                        _mdaaFuelData(0).DataCount <> _mdaaFuelData(0).DataCount Then
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S089", _
                            "Data merge setup inconsistencies.  Fuel Specific SO2 requires Emission and Fuel data.  Data Start: " & _mdaaFuelData(0).StartTime & _
                            " Count: " & _mdaaFuelData(0).DataCount & ".  Fuel Start: " & _mdaaFuelData(0).StartTime & " Count: " & _mdaaFuelData(0).DataCount & ".")
                        Return False
                    End If
                End If


        End Select
        ' Reached by rules in no case and by cases whose checks all passed.
        Return True
    End Function

    ''' <summary>
    ''' Decides whether the requested range, intTargetIndex through intTargetIndex + intDataCount -
    ''' 1, ends in data the substitution can use. It judges this by the status block holding the
    ''' last index; for example, target 10 with count 5 looks at the block containing index 14. It
    ''' returns False when that block is Invalid, or when it is Down and the nearest earlier
    ''' non-Down block is Invalid. blnUseRawData chooses which array turns block start indices into
    ''' dates.
    ''' </summary>
    Private Function CheckEndOfSuppliedData(ByVal intTargetIndex As Integer, ByVal intDataCount As Integer, ByVal blnUseRawData As Boolean) As Boolean
        Dim intLoopIndex As Integer = intTargetIndex

        Dim blnRunFail As Boolean = False
        Dim strFailString As String = ""

        Dim intSBIndex As Integer = FindStatusBlockIndex(intTargetIndex + intDataCount - 1)
        ' Validity values other than Good, Down and Invalid leave blnRunFail False, so such blocks
        ' pass.
        Select Case _sbaStatusBlocks(intSBIndex).intValidity
            Case CDSValidityTags.Good
                blnRunFail = False
            Case CDSValidityTags.Down
                ' Down blocks are skipped backwards to find what preceded the outage. The loop
                ' stops at block 0 even if that block is Down, and a Down block there does not
                ' count as a failure.
                Do While intSBIndex > 0 AndAlso _sbaStatusBlocks(intSBIndex).intValidity = CDSValidityTags.Down
                    intSBIndex -= 1
                Loop

                If _sbaStatusBlocks(intSBIndex).intValidity = CDSValidityTags.Invalid Then
                    blnRunFail = True
                Else
                    blnRunFail = False
                End If
            Case CDSValidityTags.Invalid
                blnRunFail = True
        End Select

        If blnRunFail Then
            ' Scans forward from the failing block for a later Good block; finding one suppresses
            ' the warnings below but does not change the False result.
            Do While intSBIndex < _sbaStatusBlocks.Length AndAlso _sbaStatusBlocks(intSBIndex).intValidity <> CDSValidityTags.Good
                intSBIndex = intSBIndex + 1
            Loop
            ' No Good block follows, so the invalid run reaches the end of the supplied data. The
            ' index is recomputed for the last requested index because the backward walk over Down
            ' blocks may have moved it.
            If intSBIndex >= _sbaStatusBlocks.Length Then
                intSBIndex = FindStatusBlockIndex(intLoopIndex + intDataCount - 1)
                ' The two conditions are tested independently, so one call can raise both S061 and
                ' S062.
                If LastBlockIsIncomplete() Then
                    strFailString = "Data supplied for data substitution ends with invalid data, block size is indeterminate.  "
                    If blnUseRawData Then
                        strFailString &= "Invalid block starting at " & _mdaRawData.IndexToDate(_sbaStatusBlocks(intSBIndex).intStartIndex) & "."
                    Else
                        strFailString &= "Invalid block starting at " & _mdaaFuelData(0).IndexToDate(_sbaStatusBlocks(intSBIndex).intStartIndex) & "."
                    End If
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S061", strFailString)
                End If
                If NeedsDataAfterLatest() Then
                    strFailString = "Data supplied for data substitution ends with invalid data, hour after data is indeterminate.  "
                    If blnUseRawData Then
                        strFailString &= "Invalid block starting at " & _mdaRawData.IndexToDate(_sbaStatusBlocks(intSBIndex).intStartIndex) & "."
                    Else
                        strFailString &= "Invalid block starting at " & _mdaaFuelData(0).IndexToDate(_sbaStatusBlocks(intSBIndex).intStartIndex) & "."
                    End If
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S062", strFailString)
                End If
            End If
        End If

        ' False whenever blnRunFail was set, whether or not a warning was raised.
        Return Not blnRunFail
    End Function

    ''' <summary>
    ''' Checks that availability input exists and covers the requested period for rules that need
    ''' it. The period ends at dtmTargetDate plus (intDataCount - 1) raw-data intervals; a target of
    ''' 08:00 with 24 values at 3600 seconds ends at 07:00 the next day. A supplied _mdaAvail
    ''' package takes precedence over _avsAvailSummary. Only the summary path also compares
    ''' availability rules and history depth, and those comparisons raise warnings that never return
    ''' False.
    ''' </summary>
    Private Function CheckAvailabilities(ByVal dtmTargetDate As DateTime, ByVal intDataCount As Integer) As Boolean
        Dim strFailString As String = ""
        Dim blnHasAvailDataPackage As Boolean

        Select Case _intSubRule
            ' These fuel rules and ReplaceWithMax need no availability, so they pass without
            ' reading any availability field.
            Case CDSSubstitutionRules.StandardFuel, CDSSubstitutionRules.ReplaceWithMax, _
                 CDSSubstitutionRules.OzoneOnlyFuel, CDSSubstitutionRules.OpBinFuel, CDSSubstitutionRules.NonOpBinFuel
                Return True
            Case Else
                blnHasAvailDataPackage = Not _mdaAvail Is Nothing
                Select Case _intSubRule
                    Case CDSSubstitutionRules.StandardNOx, CDSSubstitutionRules.StandardSO2, CDSSubstitutionRules.StandardO2, _
                         CDSSubstitutionRules.CoFireNOx, CDSSubstitutionRules.NonCoFireNOx, _
                         CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OzoneNonOzoneNOx, _
                         CDSSubstitutionRules.CoFireSO2, CDSSubstitutionRules.NonCoFireSO2, CDSSubstitutionRules.OzoneOnlySO2, _
                         CDSSubstitutionRules.OzoneNonOzoneSO2, _
                         CDSSubstitutionRules.OpBinNOx, CDSSubstitutionRules.NonOpBinNOx, _
                         CDSSubstitutionRules.COFireO2, CDSSubstitutionRules.NonCoFireO2, CDSSubstitutionRules.OzoneOnlyO2, _
                         CDSSubstitutionRules.OzoneNonOzoneO2, _
                         CDSSubstitutionRules.StandardHg
                        ' Fails only when both sources are missing; the message names the
                        ' pollutant group of the current rule.
                        If Not blnHasAvailDataPackage AndAlso _avsAvailSummary Is Nothing Then
                            strFailString = "Availability not supplied but required for this substitution enumeration type.  "
                            Select Case _intSubRule
                                Case CDSSubstitutionRules.StandardNOx, CDSSubstitutionRules.CoFireNOx, CDSSubstitutionRules.NonCoFireNOx, _
                                    CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OzoneNonOzoneNOx, _
                                    CDSSubstitutionRules.OpBinNOx, CDSSubstitutionRules.NonOpBinNOx
                                    strFailString = strFailString & "Enumeration type NOx."
                                Case CDSSubstitutionRules.StandardO2, CDSSubstitutionRules.COFireO2, CDSSubstitutionRules.NonCoFireO2, _
                                    CDSSubstitutionRules.OzoneOnlyO2, CDSSubstitutionRules.OzoneNonOzoneO2
                                    strFailString = strFailString & "Enumeration type O2."
                                Case CDSSubstitutionRules.StandardSO2, CDSSubstitutionRules.CoFireSO2, CDSSubstitutionRules.NonCoFireSO2, _
                                    CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneNonOzoneSO2
                                    strFailString = strFailString & "Enumeration type SO2."
                                Case CDSSubstitutionRules.StandardHg
                                    strFailString = strFailString & "Enumeration type Hg."
                            End Select
                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S063", strFailString)
                            Return False
                        End If
                        ' Without a package the summary must be present, because the check above
                        ' has already returned otherwise.
                        If Not blnHasAvailDataPackage Then
                            ' Both ends of the request must lie inside the summary's earliest and
                            ' latest dates. The interval length comes from the raw data array, not
                            ' from the availability.
                            If dtmTargetDate < _avsAvailSummary.EarliestDataDate OrElse _
                                dtmTargetDate.AddSeconds(_mdaRawData.SecondsInterval * (intDataCount - 1)) > _avsAvailSummary.LatestDataDate Then
                                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S064", _
                                    "Requested period for subsitution not supplied in availability.  Request for substitution: " & dtmTargetDate & " to " & _
                                    dtmTargetDate.AddSeconds((intDataCount - 1) * _mdaRawData.SecondsInterval) & ".  Supplied availability: " & _
                                    _avsAvailSummary.EarliestDataDate & " to " & _avsAvailSummary.LatestDataDate & ".")
                                Return False
                            End If

                            ' Mismatches between the availability rule and the ozone scope of the
                            ' substitution rule only raise warnings. Matching pairs have empty
                            ' cases and raise nothing.
                            Select Case _avsAvailSummary.AvailabilityRule
                                Case CDSAvailabilityRules.Part75OzoneOnly
                                    Select Case _intSubRule
                                        Case CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneOnlyO2
                                        Case CDSSubstitutionRules.OzoneNonOzoneNOx, CDSSubstitutionRules.OzoneNonOzoneSO2, CDSSubstitutionRules.OzoneNonOzoneO2
                                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S065", _
                                                    "An Ozone only availability is being used for a year round substitution enumeration.")
                                        Case Else
                                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S066", _
                                                    "An Ozone only availability is being used for a year round substitution enumeration.")
                                    End Select
                                Case CDSAvailabilityRules.Part75Ozone
                                    Select Case _intSubRule
                                        Case CDSSubstitutionRules.OzoneNonOzoneNOx, CDSSubstitutionRules.OzoneNonOzoneSO2, CDSSubstitutionRules.OzoneNonOzoneO2
                                        Case CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneOnlyO2
                                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S067", _
                                                    "An Ozone only substitution enumeration is being used with a year round ozone availability.")
                                        Case Else
                                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S068", _
                                                    "A standard substitution enumeration is being used with a year round ozone availability.")
                                    End Select
                                Case CDSAvailabilityRules.Part75Standard
                                    Select Case _intSubRule
                                        ' CoFireSO2 and NonCoFireSO2 raise no warning with a
                                        ' standard availability; rules not listed fall to the
                                        ' empty Case Else.
                                        Case CDSSubstitutionRules.OzoneOnlyFuel, CDSSubstitutionRules.CoFireSO2, CDSSubstitutionRules.NonCoFireSO2
                                        Case CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneOnlyO2
                                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S069", _
                                                    "A standard availability is being used for an ozone only substitution enumeration.")
                                        Case CDSSubstitutionRules.OzoneNonOzoneNOx, CDSSubstitutionRules.OzoneNonOzoneSO2, CDSSubstitutionRules.OzoneNonOzoneO2
                                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S070", _
                                                    "A standard availability is being used for an ozone substitution enumeration.")
                                        Case Else
                                    End Select
                            End Select


                            ' Too little history before the target date is only a warning; the
                            ' function still returns True.
                            If Not _avsAvailSummary.HasEnoughData(dtmTargetDate) Then
                                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "SubSummary: GetSubValues", "CDS-S071", _
                                    "Attempting to find availability without supplying enough historical data.")
                            End If
                        Else
                            ' With a package, its StartTime and EndTime bound the request instead,
                            ' and rule compatibility and history depth are not examined on this
                            ' path.
                            If dtmTargetDate < _mdaAvail.StartTime OrElse _
                                dtmTargetDate.AddSeconds(_mdaRawData.SecondsInterval * (intDataCount - 1)) > _mdaAvail.EndTime Then
                                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: GetSubValues", "CDS-S091", _
                                    "Requested period for subsitution not supplied in availability.  Request for substitution: " & dtmTargetDate & " to " & _
                                    dtmTargetDate.AddSeconds((intDataCount - 1) * _mdaRawData.SecondsInterval) & ".  Supplied availability: " & _
                                    _mdaAvail.StartTime & " to " & _mdaAvail.EndTime & ".")
                                Return False
                            End If
                        End If
                    ' Rules listed in neither case need no availability check and return True.
                    Case Else

                End Select
        End Select
        Return True
    End Function
#End Region

End Class
