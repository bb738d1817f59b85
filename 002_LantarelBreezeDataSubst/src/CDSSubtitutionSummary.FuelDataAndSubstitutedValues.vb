' Accepts per-fuel monitor data and per-fuel maximum rate (MPC) arrays for the fuel-based
' substitution rules, checks them, and merges them into the class's running raw, fuel and maximum
' arrays. AddRawFuelData takes a main data array plus fuel and MPC arrays. AddFuelData takes only
' fuel and MPC arrays and is accepted only under NonOpBinFuel. Both share _intDefinedFuelCount,
' which the first valid call sets and every later call must match, and both recalculate status
' blocks after merging. GetSubstitutedValues forwards to GetSubstitutedValuesCore.
Partial Public Class CDSSubtitutionSummary

    ''' <summary>
    ''' Returns True only when the rule is a fuel-specific SO2 or O2 rule or NonOpBinFuel, every
    ''' check passes, and every merge succeeds. Each failed check raises an error message and leaves
    ''' blnValidInput False, so the later steps are skipped and nothing is merged.
    ''' </summary>
    Public Function AddRawFuelData(mdaData As CDSMonitorDataArray, mdaaMPCs() As CDSMonitorDataArray, mdaaFuel() As CDSMonitorDataArray) As Boolean

        'This sub adds the provided monitor data elements to the raw data sets.
        Dim intCurIndex As Integer
        Dim intMaxIndex As Integer
        Dim blnResult As Boolean = False 'Default To Failure.
        Dim strError As String
        Dim blnValidInput As Boolean

        ' The accepted rules share the checks below. The second Select further down decides how
        ' many MPC arrays are required and kept.
        Select Case _intSubRule
            Case CDSDefs.CDSSubstitutionRules.CoFireSO2, CDSDefs.CDSSubstitutionRules.NonCoFireSO2, CDSDefs.CDSSubstitutionRules.COFireO2, CDSDefs.CDSSubstitutionRules.NonCoFireO2, CDSDefs.CDSSubstitutionRules.NonOpBinFuel

                'Check to ensure the arrays are consistent
                blnValidInput = True
                ' intMaxIndex is the last fuel index. It is -1 when no fuel arrays are given, and
                ' then every fuel loop below is skipped.
                intMaxIndex = mdaaFuel.Length - 1
                For intCurIndex = 0 To intMaxIndex
                    ' The loop does not stop at the first mismatch, so each fuel whose start,
                    ' interval or count differs from mdaData raises its own CDS-S032 message.
                    If mdaData.StartTime <> mdaaFuel(intCurIndex).StartTime Or mdaData.SecondsInterval <> mdaaFuel(intCurIndex).SecondsInterval Or mdaData.DataCount <> mdaaFuel(intCurIndex).DataCount Then
                        blnValidInput = False
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawFuelData", "CDS-S032", "Setup of input arrays are inconsistent.  Data Start: " & mdaData.StartTime & " Count: " & mdaData.DataCount & " Interval: " & mdaData.SecondsInterval & ".  Fuel(" & intCurIndex & ") Start: " & mdaaFuel(intCurIndex).StartTime & " Count: " & mdaaFuel(intCurIndex).DataCount & " Interval: " & mdaaFuel(intCurIndex).SecondsInterval & ".")
                    End If
                Next
                If blnValidInput Then

                    ' MPC spans are checked only after all fuels agree with mdaData, so a call
                    ' with bad fuels raises no MPC messages.
                    For intCurIndex = 0 To mdaaMPCs.Length - 1
                        If mdaData.StartTime <> mdaaMPCs(intCurIndex).StartTime Or mdaData.SecondsInterval <> mdaaMPCs(intCurIndex).SecondsInterval Or mdaData.DataCount <> mdaaMPCs(intCurIndex).DataCount Then
                            blnValidInput = False
                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawFuelData", "CDS-S033", "Setup of input arrays are inconsistent.  Data Start: " & mdaData.StartTime & " Count: " & mdaData.DataCount & " Interval: " & mdaData.SecondsInterval & ".  MPC(" & intCurIndex & ") Start: " & mdaaMPCs(intCurIndex).StartTime & " Count: " & mdaaMPCs(intCurIndex).DataCount & " Interval: " & mdaaMPCs(intCurIndex).SecondsInterval & ".")
                        End If
                    Next

                End If

                If blnValidInput Then

                    ' The first valid call fixes the fuel count. For example, a first call with 3
                    ' fuels sets it to 3, and a later call with 2 fuels fails with CDS-S035.
                    If _intDefinedFuelCount = 0 Then

                        _intDefinedFuelCount = intMaxIndex + 1
                        ' This is reached only when the first call passes an empty fuel array. The
                        ' count stays 0, so a later non-empty call can still set it.
                        If _intDefinedFuelCount = 0 Then
                            blnValidInput = False
                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawFuelData", "CDS-S034", "Fuel data not specified for fuel specific SO2 substituion enumeration type.")
                        End If

                    ElseIf _intDefinedFuelCount <> intMaxIndex + 1 Then
                        blnValidInput = False
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawFuelData", "CDS-S035", "The number of fuels supplied is inconsistent with the existing fuel count.  Defined fuels: " & _intDefinedFuelCount & " fuels supplied: " & intMaxIndex + 1 & ".")
                    End If

                End If
                If blnValidInput Then

                    Select Case _intSubRule

                        ' Co-fire rules need one MPC array per fuel, matched by index. The
                        ' non-co-fire SO2 and O2 rules match no case here, so their MPC count is
                        ' not checked.
                        Case CDSDefs.CDSSubstitutionRules.CoFireSO2, CDSDefs.CDSSubstitutionRules.COFireO2
                            'Check to see that there is an MPC defined for each fuel defined.
                            If mdaaMPCs.Length <> mdaaFuel.Length Then
                                blnValidInput = False
                                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawFuelData", "CDS-S036", "Fuel specific MPC counts don't match the number of fuels supplied.  MPC Count: " & mdaaMPCs.Length & " Fuel Count: " & mdaaFuel.Length & ".")
                            End If
                        ' NonOpBinFuel keeps a single maximum rate array for all fuels, so exactly
                        ' one MPC array is required.
                        Case CDSDefs.CDSSubstitutionRules.NonOpBinFuel

                            'Substituting for multiple parameters.  Only one MPC.
                            If mdaaMPCs.Length <> 1 Then
                                blnValidInput = False
                                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawFuelData", "CDS-S090", "Fuel is being substituted on a per parameter basis, but multiple maximum rates are defined." & "MPC Count: " & mdaaMPCs.Length & ".")
                            End If

                    End Select

                End If

                If blnValidInput Then
                    ' The storage arrays are built empty, with the incoming spans, only on the
                    ' first valid call. Later calls merge into them, and the fixed fuel count
                    ' keeps their indexes in range.
                    If _mdaRawData Is Nothing Then
                        'This is the first call to this function and 
                        'we know that we're dealing with fuel specific
                        'SO2 or O2.  Start to construct the minimum,
                        'maximum, and average data arrays.
                        _mdaRawData = New CDSMonitorDataArray(mdaData.StartTime, mdaData.SecondsInterval, mdaData.DataCount, "")

                        ' The fuel array count is fixed here from the first call's count, which
                        ' _intDefinedFuelCount then enforces on every later call.
                        ReDim _mdaaFuelData(intMaxIndex)
                        For intCurIndex = 0 To intMaxIndex
                            _mdaaFuelData(intCurIndex) = New CDSMonitorDataArray(mdaaFuel(intCurIndex).StartTime, mdaaFuel(intCurIndex).SecondsInterval, mdaaFuel(intCurIndex).DataCount, "")
                        Next

                        ' Non-co-fire SO2 and O2 rules match no case, so no maximum arrays are
                        ' created or merged for them.
                        Select Case _intSubRule
                            Case CDSDefs.CDSSubstitutionRules.CoFireSO2, CDSDefs.CDSSubstitutionRules.COFireO2
                                ReDim _mdaaFuelMaxes(intMaxIndex)
                                For intCurIndex = 0 To intMaxIndex
                                    _mdaaFuelMaxes(intCurIndex) = New CDSMonitorDataArray(mdaaMPCs(intCurIndex).StartTime, mdaaMPCs(intCurIndex).SecondsInterval, mdaaMPCs(intCurIndex).DataCount, "")
                                Next
                            Case CDSDefs.CDSSubstitutionRules.NonOpBinFuel

                                'Only a single array is needed for the maximum rates.
                                ReDim _mdaaFuelMaxes(0)
                                ' Uses the one MPC array required by the NonOpBinFuel check above.
                                _mdaaFuelMaxes(0) = New CDSMonitorDataArray(mdaaMPCs(0).StartTime, mdaaMPCs(0).SecondsInterval, mdaaMPCs(0).DataCount, "")

                        End Select

                    End If

                    'This is probably best implemented as an object to
                    'mange the list of minimum, maximum values.  This
                    'sub should check each of the data sets to see if
                    'the provided values are outside of the defined
                    'bounds of the original data set.  

                    'The new data set should also then be added to this
                    'pool of control data.
                    blnResult = _mdaRawData.MergeDataArrays(mdaData)

                    For intCurIndex = 0 To intMaxIndex
                        ' And does not short-circuit, so every remaining fuel merge is still
                        ' attempted after an earlier one fails, but the result stays False.
                        blnResult = blnResult And _mdaaFuelData(intCurIndex).MergeDataArrays(mdaaFuel(intCurIndex))
                    Next

                    Select Case _intSubRule
                        Case CDSDefs.CDSSubstitutionRules.CoFireSO2, CDSDefs.CDSSubstitutionRules.COFireO2
                            For intCurIndex = 0 To intMaxIndex
                                ' Fuel i's maximum array is merged from MPC i, relying on the
                                ' equal counts checked for co-fire rules.
                                blnResult = blnResult And _mdaaFuelMaxes(intCurIndex).MergeDataArrays(mdaaMPCs(intCurIndex))
                            Next
                        Case CDSDefs.CDSSubstitutionRules.NonOpBinFuel
                            blnResult = blnResult And _mdaaFuelMaxes(0).MergeDataArrays(mdaaMPCs(0))
                    End Select

                    ' The message lists the span of every input. Status blocks are still
                    ' recalculated after a failed merge, and False is returned.
                    If blnResult = False Then 'Something went wrong.

                        strError = "Data merge not successful. Data Start: " & mdaData.StartTime & " Count: " & mdaData.DataCount & ".  "
                        For intCurIndex = 0 To intMaxIndex
                            strError = strError & "Fuel(" & intCurIndex & ") Start: " & mdaaFuel(intCurIndex).StartTime & " Count: " & mdaaFuel(intCurIndex).DataCount & ".  "
                            ' The guard is needed because MPC arrays can be fewer than fuels: one
                            ' under NonOpBinFuel, and any number under the non-co-fire rules.
                            If intCurIndex < mdaaMPCs.Length Then strError = strError & "MPC(" & intCurIndex & ") Start: " & mdaaMPCs(intCurIndex).StartTime & " Count: " & mdaaMPCs(intCurIndex).DataCount & ".  "
                        Next
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSumamry: AddRawFuelData", "CDS-S037", strError)

                    End If

                    'Recalculate the status codes
                    RecalculateStatusBlocks(-1)

                End If

            ' Any other rule is rejected without touching stored data. The message names the
            ' method meant for that rule.
            Case Else

                blnResult = False

                strError = "Invalid procedure call for substitution type enumeration.  "

                ' A rule not named in these cases gets only the generic prefix in its message.
                Select Case _intSubRule
                    Case CDSDefs.CDSSubstitutionRules.StandardSO2, CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2
                        strError = strError & "SO2 not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.StandardO2, CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2
                        strError = strError & "O2 not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.StandardHg
                        strError = strError & "Hg not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.NonOpBinNOx
                        strError = strError & "Non-operational bin NOx not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.ReplaceWithMax
                        strError = strError & "Replace with Max not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.StandardNOx, CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, CDSDefs.CDSSubstitutionRules.OpBinNOx
                        strError = strError & "NOx not supported. Call AddRawLoadData() instead."
                    Case CDSDefs.CDSSubstitutionRules.CoFireNOx, CDSDefs.CDSSubstitutionRules.NonCoFireNOx
                        strError = strError & "Fuel Specific NOx not supported. Call AddRawLoadFuelData() instead."
                    Case CDSDefs.CDSSubstitutionRules.StandardFuel, CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel, CDSDefs.CDSSubstitutionRules.OpBinFuel
                        strError = strError & "Fuel not supported. Call AddRawLoadFuelData() or AddRawLoadData() instead."

                End Select
                ' Unlike the validation failures above, this path does not recalculate status
                ' blocks.
                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawFuelData", "CDS-S080", strError)

        End Select

        ' False unless validation passed and every merge succeeded.
        Return blnResult

    End Function

    ''' <summary>
    ''' Only NonOpBinFuel is accepted. Fuel arrays are checked against fuel 0 rather than a main
    ''' data array, and one MPC array is required per fuel. It can follow AddRawFuelData for the
    ''' same rule, extending the maximum arrays that method created.
    ''' </summary>
    Public Function AddFuelData(mdaaFuel() As CDSMonitorDataArray, mdaaMPCs() As CDSMonitorDataArray) As Boolean

        'This sub adds the provided monitor data elements to the raw data sets.
        Dim intCurIndex As Integer
        Dim intMaxIndex As Integer
        Dim blnResult As Boolean = False 'Default To Failure.
        Dim strError As String
        Dim blnValidInput As Boolean

        Select Case _intSubRule
            ' The checks follow AddRawFuelData, but they take fuel 0 as the reference span.
            Case CDSDefs.CDSSubstitutionRules.NonOpBinFuel

                'Check to ensure the arrays are consistent
                blnValidInput = True
                intMaxIndex = mdaaFuel.Length - 1
                ' The loop starts at 1 because fuel 0 is the reference. With zero or one fuel it
                ' does not run.
                For intCurIndex = 1 To intMaxIndex

                    If mdaaFuel(0).StartTime <> mdaaFuel(intCurIndex).StartTime OrElse mdaaFuel(0).SecondsInterval <> mdaaFuel(intCurIndex).SecondsInterval OrElse mdaaFuel(0).DataCount <> mdaaFuel(intCurIndex).DataCount Then
                        blnValidInput = False
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelData", "CDS-S081", "Setup of input arrays are inconsistent.  Fuel(0) Start: " & mdaaFuel(0).StartTime & " Count: " & mdaaFuel(0).DataCount & " Interval: " & mdaaFuel(0).SecondsInterval & ".  Fuel(" & intCurIndex & ") Start: " & mdaaFuel(intCurIndex).StartTime & " Count: " & mdaaFuel(intCurIndex).DataCount & " Interval: " & mdaaFuel(intCurIndex).SecondsInterval & ".")
                    End If

                Next

                ' The length guard keeps mdaaFuel(0) from being read when no fuels are passed. The
                ' empty case then fails in the fuel count check.
                If blnValidInput AndAlso mdaaFuel.Length > 0 Then

                    For intCurIndex = 0 To mdaaMPCs.Length - 1

                        If mdaaFuel(0).StartTime <> mdaaMPCs(intCurIndex).StartTime OrElse mdaaFuel(0).SecondsInterval <> mdaaMPCs(intCurIndex).SecondsInterval OrElse mdaaFuel(0).DataCount <> mdaaMPCs(intCurIndex).DataCount Then
                            blnValidInput = False
                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelData", "CDS-S082", "Setup of input arrays are inconsistend.  Fuel(0) Start: " & mdaaFuel(0).StartTime & " Count: " & mdaaFuel(0).DataCount & " Interval: " & mdaaFuel(0).SecondsInterval & ".  MPC(" & intCurIndex & ") Start: " & mdaaMPCs(intCurIndex).StartTime & " Count: " & mdaaMPCs(intCurIndex).DataCount & " Interval: " & mdaaMPCs(intCurIndex).SecondsInterval & ".")
                        End If

                    Next

                End If

                If blnValidInput Then

                    ' This shares the fuel count latch with AddRawFuelData, so fuels passed here
                    ' must match the count fixed by whichever method ran first.
                    If _intDefinedFuelCount = 0 Then

                        _intDefinedFuelCount = intMaxIndex + 1
                        If _intDefinedFuelCount = 0 Then
                            blnValidInput = False
                            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelData", "CDS-S083", "Fuel data not specified for fuel substitution enumeration type.")
                        End If

                    ElseIf _intDefinedFuelCount <> intMaxIndex + 1 Then
                        blnValidInput = False
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelData", "CDS-S084", "The number of fuels supplied is inconsistent with the existing fuel count.  Defined fuels: " & _intDefinedFuelCount & " fuels supplied: " & intMaxIndex + 1 & ".")
                    End If

                End If

                If blnValidInput Then 'Check to see that there is an MPC defined for each fuel defined.

                    ' Unlike AddRawFuelData under the same rule, each fuel needs its own MPC array
                    ' here.
                    If mdaaMPCs.Length <> mdaaFuel.Length Then
                        blnValidInput = False
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelData", "CDS-S085", "Fuel MPC counts don't match the number of fuels supplied.  MPC Count: " & mdaaMPCs.Length & " Fuel Count: " & mdaaFuel.Length & ".")
                    End If

                End If

                If blnValidInput Then

                    ' Storage is sized here only when no fuel arrays exist yet. Arrays built
                    ' by an earlier call are merged into; a missing maximum rate array is added with
                    ' its fuel array's span, so their indexes match.
                    If _mdaaFuelData Is Nothing Then
                        'This is the first call to this function and 
                        'we know that we're dealing with fuel specific
                        'SO2 or O2.  Start to construct the minimum,
                        'maximum, and average data arrays.

                        ReDim _mdaaFuelData(intMaxIndex)
                        ' Both arrays are sized from this call's count, and each is given its own
                        ' input's span.
                        ReDim _mdaaFuelMaxes(intMaxIndex)
                        For intCurIndex = 0 To intMaxIndex
                            _mdaaFuelData(intCurIndex) = New CDSMonitorDataArray(mdaaFuel(intCurIndex).StartTime, mdaaFuel(intCurIndex).SecondsInterval, mdaaFuel(intCurIndex).DataCount, "")
                            _mdaaFuelMaxes(intCurIndex) = New CDSMonitorDataArray(mdaaMPCs(intCurIndex).StartTime, mdaaMPCs(intCurIndex).SecondsInterval, mdaaMPCs(intCurIndex).DataCount, "")
                        Next

                    ElseIf _mdaaFuelMaxes.Length <= intMaxIndex Then

                        ' This runs when an earlier AddRawFuelData call left one maximum array.
                        ' For example, with 3 fuels the maximum array grows from 1 slot to 3. Slot
                        ' 0 keeps its data, and slots 1 and 2 start as Nothing.
                        ReDim Preserve _mdaaFuelMaxes(intMaxIndex)
                        For intCurIndex = 0 To intMaxIndex
                            ' New slots take the span of the stored fuel array at the same index,
                            ' not the incoming MPC span, so each maximum array lines up with its
                            ' fuel.
                            If _mdaaFuelMaxes(intCurIndex) Is Nothing Then _mdaaFuelMaxes(intCurIndex) = New CDSMonitorDataArray(_mdaaFuelData(intCurIndex).StartTime, _mdaaFuelData(intCurIndex).SecondsInterval, _mdaaFuelData(intCurIndex).DataCount, "")
                        Next

                    End If

                    'This is probably best implemented as an object to
                    'mange the list of minimum, maximum values.  This
                    'sub should check each of the data sets to see if
                    'the provided values are outside of the defined
                    'bounds of the original data set.  

                    'The new data set should also then be added to this
                    'pool of control data.
                    blnResult = _mdaaFuelData(0).MergeDataArrays(mdaaFuel(0))
                    ' Index 0 seeds the result before the loop. The count checks guarantee that at
                    ' least one fuel and one MPC reach this point.
                    blnResult = blnResult And _mdaaFuelMaxes(0).MergeDataArrays(mdaaMPCs(0))

                    ' With non-short-circuit And, every pair is merged even after an earlier
                    ' failure.
                    For intCurIndex = 1 To intMaxIndex
                        blnResult = blnResult And _mdaaFuelData(intCurIndex).MergeDataArrays(mdaaFuel(intCurIndex))
                        blnResult = blnResult And _mdaaFuelMaxes(intCurIndex).MergeDataArrays(mdaaMPCs(intCurIndex))
                    Next

                    ' As in AddRawFuelData, status blocks are recalculated even after a failed
                    ' merge.
                    If blnResult = False Then 'Something went wrong.

                        strError = "Data merge not successful. "
                        For intCurIndex = 0 To intMaxIndex
                            strError = strError & "Fuel(" & intCurIndex & ") Start: " & mdaaFuel(intCurIndex).StartTime & " Count: " & mdaaFuel(intCurIndex).DataCount & ".  "
                            ' No index guard is needed here, because the MPC count was checked to
                            ' equal the fuel count.
                            strError = strError & "MPC(" & intCurIndex & ") Start: " & mdaaMPCs(intCurIndex).StartTime & " Count: " & mdaaMPCs(intCurIndex).DataCount & ".  "
                        Next
                        CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelData", " CDS-S086", strError)

                    End If

                    'Recalculate the status codes
                    RecalculateStatusBlocks(-1)

                End If

            ' Every rule except NonOpBinFuel comes here, including the fuel-specific SO2 and O2
            ' rules that AddRawFuelData accepts.
            Case Else

                blnResult = False

                strError = "Invalid procedure call for substitution type enumeration.  "
                ' The message points each rule to its intended method. A rule not named here gets
                ' only the generic prefix.
                Select Case _intSubRule
                    Case CDSDefs.CDSSubstitutionRules.StandardSO2, CDSDefs.CDSSubstitutionRules.OzoneOnlySO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneSO2
                        strError = strError & "SO2 not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.StandardO2, CDSDefs.CDSSubstitutionRules.OzoneOnlyO2, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneO2
                        strError = strError & "O2 not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.StandardHg
                        strError = strError & "Hg not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.NonOpBinNOx
                        strError = strError & "Non-operational bin NOx not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.ReplaceWithMax
                        strError = strError & "Replace with Max not supported. Call AddRawData() instead."
                    Case CDSDefs.CDSSubstitutionRules.StandardNOx, CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, CDSDefs.CDSSubstitutionRules.OzoneNonOzoneNOx, CDSDefs.CDSSubstitutionRules.OpBinNOx
                        strError = strError & "NOx not supported. Call AddRawLoadData() instead."
                    Case CDSDefs.CDSSubstitutionRules.CoFireNOx, CDSDefs.CDSSubstitutionRules.NonCoFireNOx
                        strError = strError & "Fuel Specific NOx not supported. Call AddRawLoadFuelData() instead."
                    Case CDSDefs.CDSSubstitutionRules.StandardFuel, CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel, CDSDefs.CDSSubstitutionRules.OpBinFuel
                        strError = strError & "Fuel not supported. Call AddRawLoadFuelData() or AddRawLoadData() instead."
                    Case CDSDefs.CDSSubstitutionRules.CoFireSO2, CDSDefs.CDSSubstitutionRules.NonCoFireSO2
                        strError = strError & "Fuel Specific SO2 not supported. Call AddRawFuelData() instead."
                    Case CDSDefs.CDSSubstitutionRules.COFireO2, CDSDefs.CDSSubstitutionRules.NonCoFireO2
                        strError = strError & "Fuel Specific O2 not supported. Call AddRawFuelData() instead."
                End Select
                CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelData", "CDS-S087", strError)

        End Select

        ' False on any rejected rule, failed check or failed merge.
        Return blnResult

    End Function

    ''' <summary>
    ''' The message display flag defaults to True when the caller omits it.
    ''' </summary>
    Public Function GetSubstitutedValues(dtmTargetDate As DateTime, intDataCount As Integer, Optional blnDisplayMODC10MsgToUser As Boolean = True) As CDSSubstitutionDataArray
        ' Nothing is always passed as the fourth argument, so callers of this overload cannot
        ' supply it.
        Return GetSubstitutedValuesCore(dtmTargetDate, intDataCount, blnDisplayMODC10MsgToUser, Nothing)
    End Function

End Class
