' Merges raw pollutant, load, fuel and maximum potential rate data into the substitution summary's
' stored arrays for the fuel-based substitution rules. Each method first checks that the current
' rule allows the call. It then checks that every input array shares one start, interval and
' count, and that the fuel count matches the one both methods share in _intDefinedFuelCount. On
' the first successful call it allocates empty stored arrays shaped like the inputs, and later
' calls merge into them. Each method then calls RecalculateStatusBlocks and returns whether every
' merge succeeded; a failed check raises a CDS message and returns False without merging.
Option Strict On
Imports System.Math
Imports Lantarel.Breeze.DataSubst.CDSDefs
Imports Lantarel.Breeze.DataSubst.CDSMessageRaising

Partial Public Class CDSSubtitutionSummary

    ' Private variables for this class

#Region " AddRawLoadFuelData(...) "
    ''' <summary>
    ''' AddRawLoadFuelData adds raw data, load data, and raw fuel data
    '''   to the summary object.
    ''' </summary>
    ''' <param name="mdaData">Raw pollutant data array (CDSMonitorDataArray).  Parameter may not be NULL.</param>
    ''' <param name="mdaaMPCs">Maximum potential rate data array (CDSMonitorDataArray).  Parameter may not be NULL.</param>
    ''' <param name="mdaLoad">Load data array (CDSMonitorDataArray).  Parameter may not be NULL.</param>
    ''' <param name="mdaaFuel">Raw fuel data array (CDSMonitorDataArray).  Parameter may not be NULL.</param>
    ''' <returns>True or False depending on the success of adding the data.</returns>
    ''' <remarks></remarks>
    Public Function AddRawLoadFuelData(ByVal mdaData As CDSMonitorDataArray, _
                                 ByVal mdaaMPCs As CDSMonitorDataArray(), _
                                 ByVal mdaLoad As CDSMonitorDataArray, _
                                 ByVal mdaaFuel As CDSMonitorDataArray()) As Boolean

        Dim strError As String
        ' booFailure is True while every check has passed and turns False on the first failed one;
        ' each later check block runs only while it is still True.
        Dim booFailure As Boolean

        ' Holds the highest fuel index (Length - 1), so an empty fuel array gives -1 and every
        ' fuel loop runs zero times.
        Dim intFuelCount As Integer

        Dim idx As Integer

        ' Starts False, so every exit before the merge step, including the invalid-procedure path,
        ' returns False.
        Dim booResult As Boolean

        '-------------------------------
        '-------------------------------
        '----- Error checking
        '-------------------------------

        booResult = False

        ' VB Case arms do not fall through, so each empty arm just continues. The rules that get
        ' past here are StandardFuel, CoFireNOx, NonCoFireNOx, OzoneOnlyFuel and OpBinFuel.
        Select Case _intSubRule
            Case CDSSubstitutionRules.StandardFuel  ' Acceptable procedure call...proceed
            Case CDSSubstitutionRules.ReplaceWithMax
                GoTo INVALID_PROCEDURE
            Case CDSSubstitutionRules.CoFireNOx
            Case CDSSubstitutionRules.NonCoFireNOx
            Case CDSSubstitutionRules.OzoneOnlyNOx
                GoTo INVALID_PROCEDURE
            Case CDSSubstitutionRules.OzoneNonOzoneNOx
                GoTo INVALID_PROCEDURE
            Case CDSSubstitutionRules.OzoneOnlyFuel
            Case CDSSubstitutionRules.OpBinFuel
            Case Else
                GoTo INVALID_PROCEDURE
        End Select

        '---------------------------------------------------
        '---- Start/Interval/ValueCount consistency checking
        '---------------------------------------------------

        booFailure = True

        ' Every MPC array must match the raw data in start, interval and count. The loop does not
        ' stop at a mismatch, so one S017 message is raised for each bad MPC array.
        For idx = 0 To mdaaMPCs.Length - 1
            If mdaData.StartTime <> mdaaMPCs(idx).StartTime OrElse mdaData.SecondsInterval <> mdaaMPCs(idx).SecondsInterval OrElse mdaData.DataCount <> mdaaMPCs(idx).DataCount Then
                booFailure = False
                RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadFuelData", "CDS-S017", "Setup of input arrays are inconsistent.  Data Start: " & CStr(mdaData.StartTime) & " Count: " & CStr(mdaData.DataCount) & " Interval: " & CStr(mdaData.SecondsInterval) & ".  MPC(" & CStr(idx) & ") Start: " & CStr(mdaaMPCs(idx).StartTime) & " Count: " & CStr(mdaaMPCs(idx).DataCount) & " Interval: " & CStr(mdaaMPCs(idx).SecondsInterval) & ".")
            End If
        Next

        ' The load array is compared against the raw data only if all MPC arrays matched.
        If booFailure Then
            If mdaData.StartTime <> mdaLoad.StartTime OrElse mdaData.SecondsInterval <> mdaLoad.SecondsInterval OrElse mdaData.DataCount <> mdaLoad.DataCount Then
                booFailure = False
                RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary:  AddRawLoadFuelData", "CDS-S018", "Setup of input arrays are inconsistent.  Data Start: " & CStr(mdaData.StartTime) & " Count: " & CStr(mdaData.DataCount) & " Interval: " & CStr(mdaData.SecondsInterval) & ".  Load Start: " & CStr(mdaLoad.StartTime) & " Count: " & CStr(mdaLoad.DataCount) & " Interval: " & CStr(mdaLoad.SecondsInterval) & ".")
            End If
        End If

        If booFailure Then
            ' intFuelCount is set only on this path; if an earlier check failed it stays 0 but is
            ' never used, because the method exits before allocation.
            intFuelCount = mdaaFuel.Length - 1
            For idx = 0 To intFuelCount
                If mdaData.StartTime <> mdaaFuel(idx).StartTime OrElse mdaData.SecondsInterval <> mdaaFuel(idx).SecondsInterval OrElse mdaData.DataCount <> mdaaFuel(idx).DataCount Then
                    booFailure = False
                    RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadFuelData", "CDS-S019", "Setup of input arrays are inconsistent.  Data Start: " & CStr(mdaData.StartTime) & " Count: " & CStr(mdaData.DataCount) & " Interval: " & CStr(mdaData.SecondsInterval) & ".  Fuel(" & CStr(idx) & ") Start: " & CStr(mdaaFuel(idx).StartTime) & " Count: " & CStr(mdaaFuel(idx).DataCount) & " Interval: " & CStr(mdaaFuel(idx).SecondsInterval) & ".")
                End If
            Next
        End If

        '---------------------------------------------------
        '----  Raw data fuel count consistency checking
        '---------------------------------------------------

        If booFailure Then
            ' This count is shared with AddFuelLoadData. The first call that reaches here fixes
            ' it: three fuel arrays give intFuelCount 2 and a defined count of 3. It stays set
            ' even if the MPC count check below then fails and nothing is merged.
            If _intDefinedFuelCount = 0 Then
                _intDefinedFuelCount = intFuelCount + 1

                ' An empty fuel array gives intFuelCount -1, so the defined count stays 0 and the
                ' call is rejected; a later call can still set the count.
                If _intDefinedFuelCount = 0 Then
                    booFailure = False
                    strError = "Fuel data not specified for fuel specific substitution enumeration type.  "
                    ' OpBinFuel matches no arm here, so its message ends after the first sentence.
                    Select Case _intSubRule
                        Case CDSSubstitutionRules.StandardFuel, CDSSubstitutionRules.OzoneOnlyFuel
                            strError = strError & "Substitution enumeration Fuel."
                        Case CDSSubstitutionRules.CoFireNOx, CDSSubstitutionRules.NonCoFireNOx
                            strError = strError & "Substitution enumeration Fuel Specific NOx."
                    End Select

                    RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadFuelData", "CDS-S020", strError)
                End If
            Else
                ' With 3 fuels already defined, a call passing two fuel arrays compares 3 with 1 +
                ' 1 and fails with S021.
                If _intDefinedFuelCount <> intFuelCount + 1 Then
                    booFailure = False
                    RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadFuelData", "CDS-S021", "The number of fuels supplied is inconsistent with the existing fuel count.  Defined fuels: " & CStr(_intDefinedFuelCount) & " fuels supplied: " & CStr(intFuelCount + 1) & ".")
                End If
            End If
        End If

        '------------------------------------
        '---- mdaaMPCs array consistency checking
        '-------------------------------------

        If booFailure Then
            ' StandardFuel, OzoneOnlyFuel and OpBinFuel fall through to the single-MPC check. The
            ' two fuel-specific NOx rules jump to the per-fuel check. Other rules never reach here
            ' because the first Select sent them to INVALID_PROCEDURE.
            Select Case _intSubRule
                Case CDSSubstitutionRules.StandardFuel
                Case CDSSubstitutionRules.ReplaceWithMax
                    GoTo DoneMPCCount
                Case CDSSubstitutionRules.CoFireNOx
                    GoTo FrSpMPC
                Case CDSSubstitutionRules.NonCoFireNOx
                    GoTo FrSpMPC
                Case CDSSubstitutionRules.OzoneOnlyNOx
                    GoTo DoneMPCCount
                Case CDSSubstitutionRules.OzoneNonOzoneNOx
                    GoTo DoneMPCCount
                Case CDSSubstitutionRules.OzoneOnlyFuel
                Case CDSSubstitutionRules.OpBinFuel
                Case Else
                    GoTo DoneMPCCount
            End Select

            ' Per-parameter rules need exactly one MPC array, whatever the fuel count: two fuels
            ' with one MPC pass, while two MPCs fail with S022.
            If mdaaMPCs.Length <> 1 Then
                booFailure = False
                RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadFuelData", "CDS-S022", "Fuel is being substituted on a per parameter basis, but multiple maximum rates are defined.MPC Count: " & CStr(mdaaMPCs.Length) & ".")
            End If
            GoTo DoneMPCCount

FrSpMPC:     ' Jump statement to this code
            ' Fuel-specific NOx needs one MPC array per fuel: two fuels need two MPC arrays, so
            ' that mdaaMPCs(idx) exists for each fuel index used below.
            If mdaaMPCs.Length <> mdaaFuel.Length Then
                booFailure = False
                RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadFuelData", "CDS-S023", "Fuel specific MPC counts don't match the number of fuels supplied.  MPC Count: " & CStr(mdaaMPCs.Length) & " Fuel Count: " & CStr(mdaaFuel.Length) & ".")
            End If

        End If
DoneMPCCount:

        '-------------------------------
        '----- Allocate data arrays
        '-------------------------------

        If Not booFailure Then GoTo DoneProcedureError ' Checking to see if errors were found in the consistency checks above

        ' Allocation depends only on the raw array. The first successful call sizes every stored
        ' array from its inputs, and later calls only merge. If only AddFuelLoadData has run
        ' before, the load, fuel and max arrays it built are replaced here by fresh empty ones.
        If _mdaRawData Is Nothing Then
            _mdaRawData = New CDSMonitorDataArray(mdaData.StartTime, mdaData.SecondsInterval, mdaData.DataCount, "")
            _mdaLoadData = New CDSMonitorDataArray(mdaLoad.StartTime, mdaLoad.SecondsInterval, mdaLoad.DataCount, "")
            ' ReDim takes the upper bound, so intFuelCount gives intFuelCount + 1 slots, one per
            ' fuel.
            ReDim _mdaaFuelData(intFuelCount)
            For idx = 0 To intFuelCount
                _mdaaFuelData(idx) = New CDSMonitorDataArray(mdaaFuel(idx).StartTime, mdaaFuel(idx).SecondsInterval, mdaaFuel(idx).DataCount, "")
            Next

            ' The same rule split as the MPC count check decides whether one max array or one per
            ' fuel is allocated.
            Select Case _intSubRule
                Case CDSSubstitutionRules.StandardFuel
                Case CDSSubstitutionRules.ReplaceWithMax
                    GoTo MPCAllocSkip
                Case CDSSubstitutionRules.CoFireNOx
                    GoTo FrnSpMPCAlloc
                Case CDSSubstitutionRules.NonCoFireNOx
                    GoTo FrnSpMPCAlloc
                Case CDSSubstitutionRules.OzoneOnlyNOx
                    GoTo MPCAllocSkip
                Case CDSSubstitutionRules.OzoneNonOzoneNOx
                    GoTo MPCAllocSkip
                Case CDSSubstitutionRules.OzoneOnlyFuel
                Case CDSSubstitutionRules.OpBinFuel
                Case Else
                    GoTo MPCAllocSkip
            End Select
            ' One slot, shaped like mdaaMPCs(0), which exists because the S022 check required
            ' exactly one MPC array.
            ReDim _mdaaFuelMaxes(0)
            _mdaaFuelMaxes(0) = New CDSMonitorDataArray(mdaaMPCs(0).StartTime, mdaaMPCs(0).SecondsInterval, mdaaMPCs(0).DataCount, "")
            GoTo MPCAllocSkip

FrnSpMPCAlloc:
            ' One max array per fuel, indexed like the fuel arrays; the S023 check guarantees
            ' mdaaMPCs has that many entries.
            ReDim _mdaaFuelMaxes(intFuelCount)
            For idx = 0 To intFuelCount
                _mdaaFuelMaxes(idx) = New CDSMonitorDataArray(mdaaMPCs(idx).StartTime, mdaaMPCs(idx).SecondsInterval, mdaaMPCs(idx).DataCount, "")
            Next
        End If

MPCAllocSkip:
        '-----------------------------
        '----  Merge local data chunk arrays
        '----------------------------

        booResult = _mdaRawData.MergeDataArrays(mdaData)
        ' And does not short-circuit, so every array is merged even after one merge fails, and
        ' booResult ends True only if all merges succeed.
        booResult = booResult And _mdaLoadData.MergeDataArrays(mdaLoad)
        For idx = 0 To intFuelCount
            booResult = booResult And _mdaaFuelData(idx).MergeDataArrays(mdaaFuel(idx))
        Next
        ' Per-parameter rules merge only slot 0 of the max arrays. If AddFuelLoadData built more
        ' slots, the others are left untouched by this call.
        Select Case _intSubRule
            Case CDSSubstitutionRules.StandardFuel
            Case CDSSubstitutionRules.ReplaceWithMax
                GoTo MPCMerge
            Case CDSSubstitutionRules.CoFireNOx
                GoTo FrSpMPCMerge
            Case CDSSubstitutionRules.NonCoFireNOx
                GoTo FrSpMPCMerge
            Case CDSSubstitutionRules.OzoneOnlyNOx
                GoTo MPCMerge
            Case CDSSubstitutionRules.OzoneNonOzoneNOx
                GoTo MPCMerge
            Case CDSSubstitutionRules.OzoneOnlyFuel
            Case CDSSubstitutionRules.OpBinFuel
            Case Else
                GoTo MPCMerge
        End Select
        ' mdaaMPCs(0) is the single MPC array the count check allowed.
        booResult = booResult And _mdaaFuelMaxes(0).MergeDataArrays(mdaaMPCs(0))
        GoTo MPCMerge

FrSpMPCMerge:
        For idx = 0 To intFuelCount
            booResult = booResult And _mdaaFuelMaxes(idx).MergeDataArrays(mdaaMPCs(idx))
        Next
MPCMerge:
        ' The failure message lists the start and count of each input array. It does not say which
        ' merge failed.
        If Not booResult Then  ' Error occured during data merge
            strError = "Data merge not successful.  Data Start: " & CStr(mdaData.StartTime) & " Count: " & CStr(mdaData.DataCount) & ".  Load Start: " & CStr(mdaLoad.StartTime) & " Count: " & CStr(mdaLoad.DataCount) & ".  "
            For idx = 0 To intFuelCount
                strError = strError & "Fuel(" & CStr(idx) & ") Start: " & CStr(mdaaFuel(idx).StartTime) & " Count: " & CStr(mdaaFuel(idx).DataCount) & ".  "
            Next

            Select Case _intSubRule
                Case CDSSubstitutionRules.StandardFuel
                Case CDSSubstitutionRules.ReplaceWithMax
                    GoTo MPCMess
                Case CDSSubstitutionRules.CoFireNOx
                    GoTo FrSpMPCMess
                Case CDSSubstitutionRules.NonCoFireNOx
                    GoTo FrSpMPCMess
                Case CDSSubstitutionRules.OzoneOnlyNOx
                    GoTo MPCMess
                Case CDSSubstitutionRules.OzoneNonOzoneNOx
                    GoTo MPCMess
                Case CDSSubstitutionRules.OzoneOnlyFuel
                Case CDSSubstitutionRules.OpBinFuel
                Case Else
                    GoTo MPCMess
            End Select
            ' The MPC part of the message reports the stored max arrays' spans, not the input MPC
            ' spans.
            strError = strError & "MPC Start: " & CStr(_mdaaFuelMaxes(0).StartTime) & " Count: " & CStr(_mdaaFuelMaxes(0).DataCount) & "."
            GoTo MPCMess

FrSpMPCMess:
            For idx = 0 To intFuelCount
                strError = strError & "MPC(" & CStr(idx) & ") Start: " & CStr(_mdaaFuelMaxes(idx).StartTime) & " Count: " & CStr(_mdaaFuelMaxes(idx).DataCount) & ".  "
            Next

MPCMess:
            RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadFuelData", "CDS-S024", strError)
        End If

        ' Runs after every merge attempt, including a failed one; the return value still reports
        ' the merge result.
        RecalculateStatusBlocks(-1)

        GoTo DoneProcedureError


        '-------------------------------
        '----- Error parsing
        '-------------------------------
INVALID_PROCEDURE:
        ' Reached only from the first Select, with booResult still False. A rule not named in the
        ' Select below gets only this opening sentence in its message.
        strError = "Invalid procedure call for substitution type enumeration.  "
        Select Case _intSubRule
            Case CDSSubstitutionRules.StandardNOx, CDSSubstitutionRules.OzoneNonOzoneNOx, CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OpBinNOx
                strError = strError & "NOx not supported. Call AddRawLoadData() instead."
            Case CDSSubstitutionRules.StandardO2, CDSSubstitutionRules.OzoneOnlyO2, CDSSubstitutionRules.OzoneNonOzoneO2
                strError = strError & "Standard O2 not supported. Call AddRawData() instead."
            Case CDSSubstitutionRules.StandardSO2, CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneNonOzoneSO2
                strError = strError & "SO2 not supported. Call AddRawData() instead."
            Case CDSSubstitutionRules.StandardHg
                strError = strError & "Hg not supported. Call AddRawData() instead."
            Case CDSSubstitutionRules.NonOpBinNOx
                strError = strError & "Non-operational bin NOx not supported. Call AddRawData() instead."
            Case CDSSubstitutionRules.ReplaceWithMax
                strError = strError & "Replace with Max not supported. Call AddRawData() instead."
            Case CDSSubstitutionRules.CoFireSO2, CDSSubstitutionRules.NonCoFireSO2
                strError = strError & "Fuel Specific SO2 not supported. Call AddRawFuelData() instead."
            Case CDSSubstitutionRules.COFireO2, CDSSubstitutionRules.NonCoFireO2
                strError = strError & "Fuel Specific O2 not supported. Call AddRawFuelData() instead."
            Case CDSSubstitutionRules.NonOpBinFuel
                strError = strError & "Non-operational bin Fuel not supported. Call AddRawData(), AddFuelData(), or AddRawFuelData() instead."
        End Select
        RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddRawLoadFuelData", "CDS-S025", strError)

DoneProcedureError:
        ' Returns False for any failed check or invalid rule, and otherwise the combined result of
        ' the merges.
        Return booResult


    End Function
#End Region

#Region " AddFuelLoadData(...) "
    ''' <summary>
    ''' AddFuelLoadData adds load and measured fuel data to the summary object
    ''' </summary>
    ''' <param name="mdaaFuel">Fuel data array (CDSMonitorDataArray()).  Parameter may not be NULL.</param>
    ''' <param name="mdaaMPCs">Maximum potential rate data array (CDSMonitorDataArray).  Parameter may not be NULL.</param>
    ''' <param name="mdaLoad">Load data array (CDSMonitorDataArray).  Parameter may not be NULL.</param>
    ''' <returns>True or False depending on the success of adding the data.</returns>
    ''' <remarks></remarks>
    Public Function AddFuelLoadData(ByVal mdaaFuel As CDSMonitorDataArray(), _
                                  ByVal mdaaMPCs As CDSMonitorDataArray(), _
                                  ByVal mdaLoad As CDSMonitorDataArray) As Boolean

        ' Same convention as in AddRawLoadFuelData: True means every check so far has passed.
        Dim booFailure As Boolean
        ' Never assigned before the early exits. VB Boolean locals start False, so a failed check
        ' returns False.
        Dim booResult As Boolean

        Dim idx As Integer
        Dim intFuelCount As Integer

        Dim strError As String

        '-------------------------------
        '-------------------------------
        '----- Error checking
        '-------------------------------

        Select Case _intSubRule
            ' Only the three per-parameter fuel rules are accepted. Fuel-specific NOx and every
            ' other rule go to INVALID_PROCEDURE.
            Case CDSSubstitutionRules.StandardFuel
            Case CDSSubstitutionRules.OzoneOnlyFuel
            Case CDSSubstitutionRules.OpBinFuel
            Case Else
                GoTo INVALID_PROCEDURE
        End Select

        '---------------------------------------------------
        '---- Start/Interval/ValueCount consistency checking
        '---------------------------------------------------

        booFailure = True

        ' With no raw data here, the load array is the reference span that each fuel and MPC array
        ' must match.
        intFuelCount = mdaaFuel.Length - 1
        For idx = 0 To intFuelCount
            ' The first comparison uses Or instead of OrElse. All sides are plain comparisons, so
            ' the result is the same and only the evaluation order differs.
            If mdaLoad.StartTime <> mdaaFuel(idx).StartTime Or mdaLoad.SecondsInterval <> mdaaFuel(idx).SecondsInterval OrElse mdaLoad.DataCount <> mdaaFuel(idx).DataCount Then
                booFailure = False
                RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelLoadData", "CDS-S026", "Setup of input arrays are inconsistent.  Load Start: " & CStr(mdaLoad.StartTime) & " Count: " & CStr(mdaLoad.DataCount) & " Interval: " & CStr(mdaLoad.SecondsInterval) & ".  Fuel(" & CStr(idx) & ") Start: " & CStr(mdaaFuel(idx).StartTime) & " Count: " & CStr(mdaaFuel(idx).DataCount) & " Interval: " & CStr(mdaaFuel(idx).SecondsInterval) & ".  ")
            End If
        Next

        ' Each MPC array is checked against the load array only if all fuel arrays matched, with
        ' one S027 per mismatch.
        If booFailure Then
            For idx = 0 To mdaaMPCs.Length - 1
                If mdaLoad.StartTime <> mdaaMPCs(idx).StartTime OrElse mdaLoad.SecondsInterval <> mdaaMPCs(idx).SecondsInterval OrElse mdaLoad.DataCount <> mdaaMPCs(idx).DataCount Then
                    booFailure = False
                    RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelLoadData", "CDS-S027", "Setup of input arrays are inconsistent.  Load Start: " & CStr(mdaLoad.StartTime) & " Count: " & CStr(mdaLoad.DataCount) & " Interval: " & CStr(mdaLoad.SecondsInterval) & ".  MPC(" & CStr(idx) & ") Start: " & CStr(mdaaMPCs(idx).StartTime) & " Count: " & CStr(mdaaMPCs(idx).DataCount) & " Interval: " & CStr(mdaaMPCs(idx).SecondsInterval) & ".  ")
                End If
            Next
        End If

        '---------------------------------------------------
        '----  Fuel data fuel count consistency checking
        '---------------------------------------------------

        If booFailure Then
            ' This is the same fuel count AddRawLoadFuelData uses, so calls to either method on
            ' one summary are checked against it. An empty fuel array leaves the count at 0,
            ' so a later call can still set it, and is rejected.
            If _intDefinedFuelCount = 0 Then
                _intDefinedFuelCount = intFuelCount + 1
                If _intDefinedFuelCount = 0 Then
                    booFailure = False
                    RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelLoadData", "CDS-S020", "Fuel data not specified for fuel specific substitution enumeration type.  ")
                End If
            Else
                If _intDefinedFuelCount <> intFuelCount + 1 Then
                    booFailure = False
                    RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelLoadData", "CDS-S028", "The number of fuels supplied is inconsistent with the existing fuel count.  Defined fuels: " & CStr(_intDefinedFuelCount) & " fuels supplied: " & CStr(intFuelCount + 1) & ".")
                End If
            End If
        End If

        '------------------------------------
        '---- mdaaMPCs array consistency checking
        '-------------------------------------

        If booFailure Then
            ' Unlike AddRawLoadFuelData, which allows one MPC for these same rules, this call
            ' needs one MPC array per fuel: two fuels need two MPC arrays.
            If mdaaMPCs.Length <> mdaaFuel.Length Then
                booFailure = False
                RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelLoadData", "CDS-S029", "Fuel specific MPC counts don't match the number of fuels supplied.  MPC Count: " & CStr(mdaaMPCs.Length) & " Fuel Count: " & CStr(mdaaFuel.Length) & ".")
            End If
        End If


        '-------------------------------
        '----- Allocate data arrays
        '-------------------------------

        If Not booFailure Then GoTo DoneProcedureError ' Checking to see if errors were found in the consistency checks above

        ' Allocation depends only on the load array. If it already exists, the fuel arrays are
        ' not rebuilt; a maximum-rate array built with one slot (AddRawLoadFuelData's
        ' per-parameter rules) gets a slot for each further fuel, with that fuel array's span.
        If _mdaLoadData Is Nothing Then
            ' First-time allocation builds load, fuel and max arrays that start empty, each shaped
            ' like its matching input.
            _mdaLoadData = New CDSMonitorDataArray(mdaLoad.StartTime, mdaLoad.SecondsInterval, mdaLoad.DataCount, "")
            ReDim _mdaaFuelData(intFuelCount)
            ' The max arrays get the same intFuelCount + 1 slots as the fuel arrays, so both can
            ' be indexed by fuel in the merge loop.
            ReDim _mdaaFuelMaxes(intFuelCount)

            For idx = 0 To intFuelCount
                _mdaaFuelData(idx) = New CDSMonitorDataArray(mdaaFuel(idx).StartTime, mdaaFuel(idx).SecondsInterval, mdaaFuel(idx).DataCount, "")
                _mdaaFuelMaxes(idx) = New CDSMonitorDataArray(mdaaMPCs(idx).StartTime, mdaaMPCs(idx).SecondsInterval, mdaaMPCs(idx).DataCount, "")
            Next
        ElseIf _mdaaFuelMaxes.Length <= intFuelCount Then
            ReDim Preserve _mdaaFuelMaxes(intFuelCount)
            For idx = 0 To intFuelCount
                ' ReDim Preserve keeps slot 0 and the data already merged into it. _mdaaFuelData
                ' has intFuelCount + 1 entries because the shared fuel count check passed.
                If _mdaaFuelMaxes(idx) Is Nothing Then _mdaaFuelMaxes(idx) = New CDSMonitorDataArray(_mdaaFuelData(idx).StartTime, _mdaaFuelData(idx).SecondsInterval, _mdaaFuelData(idx).DataCount, "")
            Next
        End If

        '-----------------------------
        '----  Merge local data chunk arrays
        '----------------------------

        booResult = _mdaLoadData.MergeDataArrays(mdaLoad)
        ' And does not short-circuit, so every fuel and max array is merged even after an earlier
        ' merge fails.
        For idx = 0 To intFuelCount
            booResult = booResult And _mdaaFuelData(idx).MergeDataArrays(mdaaFuel(idx))
            booResult = booResult And _mdaaFuelMaxes(idx).MergeDataArrays(mdaaMPCs(idx))
        Next

        If Not booResult Then  ' Error occured during data merge
            ' The message lists each fuel's span beside its MPC's span, taken from the inputs.
            strError = "Data merge not successful.  Load Start: " & CStr(mdaLoad.StartTime) & " Count: " & CStr(mdaLoad.DataCount) & ".  "
            For idx = 0 To intFuelCount
                strError = strError & "Fuel(" & CStr(idx) & ") Start: " & CStr(mdaaFuel(idx).StartTime) & " Count: " & CStr(mdaaFuel(idx).DataCount) & " "
                strError = strError & "MPC(" & CStr(idx) & ") Start: " & CStr(mdaaMPCs(idx).StartTime) & " Count: " & CStr(mdaaMPCs(idx).DataCount) & ".  "
            Next
            RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelLoadData", "CDS-S030", strError)
        End If

        ' Runs even after a failed merge, as in AddRawLoadFuelData, but with 0 where that method
        ' passes -1.
        RecalculateStatusBlocks(0)

        GoTo DoneProcedureError

        '-------------------------------
        '----- Error parsing
        '-------------------------------
INVALID_PROCEDURE:
        ' Set explicitly here because booResult was never given a value on this path.
        booResult = False
        ' Each arm below names the method the current rule needs. A rule not named gets only this
        ' first sentence.
        strError = "Invalid precedural call for substitution type enumeration.  "
        Select Case _intSubRule
            Case CDSSubstitutionRules.StandardNOx, CDSSubstitutionRules.OzoneNonOzoneNOx, CDSSubstitutionRules.OzoneOnlyNOx, CDSSubstitutionRules.OpBinNOx
                strError = strError & "Standard NOx requires AddRawLoadData."
            Case CDSSubstitutionRules.StandardO2, CDSSubstitutionRules.OzoneOnlyO2, CDSSubstitutionRules.OzoneNonOzoneO2
                strError = strError & "Standard O2 requires AddRawData."
            Case CDSSubstitutionRules.StandardSO2, CDSSubstitutionRules.OzoneOnlySO2, CDSSubstitutionRules.OzoneNonOzoneSO2
                strError = strError & "SO2 requires AddRawData."
            Case CDSSubstitutionRules.StandardHg
                strError = strError & "Hg requires AddRawData."
            Case CDSSubstitutionRules.NonOpBinNOx
                strError = strError & "Non-operational bin NOx requires AddRawData."
            Case CDSSubstitutionRules.ReplaceWithMax
                strError = strError & "Replace with Max requires AddRawData."
            Case CDSSubstitutionRules.CoFireNOx, CDSSubstitutionRules.NonCoFireNOx
                strError = strError & "Fuel Specific NOx requires AddRawLoadFuelData."
            Case CDSSubstitutionRules.CoFireSO2, CDSSubstitutionRules.NonCoFireSO2
                strError = strError & "Fuel Specific SO2 requires AddRawFuelData."
            Case CDSSubstitutionRules.COFireO2, CDSSubstitutionRules.NonCoFireO2
                strError = strError & "Fuel Specific O2 requires AddRawFuelData."
            Case CDSSubstitutionRules.NonOpBinFuel
                strError = strError & "Non-operational bin Fuel requires either AddRawData, AddFuelData, or AddRawFuelData."
        End Select
        RaiseCDSMessage(CDSMessageTypes.Error, "SubSummary: AddFuelLoadData", "CDS-S031", strError)


DoneProcedureError:
        ' Returns False for an invalid rule or a failed check, and otherwise the combined result
        ' of the load, fuel and max merges.
        Return booResult
    End Function
#End Region

End Class
