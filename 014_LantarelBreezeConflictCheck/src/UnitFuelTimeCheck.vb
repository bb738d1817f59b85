' Checks that hourly fuel op times agree with the unit op time for each unit/stack/pipe whose
' record ORIS equals mp.ORISCode_(), and records each mismatch as a Serious conflict. Run first
' calls GetOpTimeDPAsForEachUnit, which makes two passes over the configuration records. The first
' pass creates one OpTimeDPAInfo per ORIS and unit ID key from unit op-time records; the second
' attaches fuel op-time series to the matching info by fuel type. Run then calls CheckForConflicts
' on each info, comparing the positive fuel times hour by hour with the unit time. Missing records
' or series raise warnings and make the result False, but the remaining units are still checked.
Option Explicit On
Option Strict On
Option Infer Off

Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport


Friend Module UnitFuelTimeCheck
    ''' <summary>
    ''' In these templates the numeric arguments {1} and {3} (and {0} in the total message) are
    ''' shown with two decimals.
    ''' </summary>
    Private Const cSingleFuelTimeNotEqualToUnitTime As String = _
        "{0} ({1:0.00}) does not equal {2} ({3:0.00})."
    Private Const cFuelTimeExceedsUnitTime As String = _
        "{0} ({1:0.00}) exceeds {2} ({3:0.00})."
    Private Const cTotalFuelTimeLessThanUnitTime As String = _
        "Total fuel usage time ({0:0.00}) is less than {1} ({2:0.00})."

    ''' <summary>
    ''' Groups one unit's op-time series with its fuel op-time series, keyed by fuel type. Key ties
    ''' fuel records to their unit record.
    ''' </summary>
    Private Class OpTimeDPAInfo
        Public ReadOnly Key As String
        Public ReadOnly ORIS As Integer
        Public ReadOnly USPID As String

        Public UnitOpTimeDPA As IDPANumeric
        Public FuelOpTimeDPAs As New Dictionary(Of String, Common.General.IDPANumeric)

        Public Sub New(ByVal rec As BreezeHourlyConfigRecord)
            Me.Key = OpTimeDPAInfo.AssembleKey(rec)
            Me.ORIS = rec.ORIS
            Me.USPID = rec.UnitStackPipeID
        End Sub

        Public Shared Function AssembleKey(ByVal rec As BreezeHourlyConfigRecord) As String
            ' The ORIS is zero-padded to six digits, so ORIS 1234 with ID "CS01" gives
            ' "001234.CS01". A unit record and a fuel record of the same source yield equal keys.
            Return String.Format("{0:000000}.{1}", rec.ORIS, rec.UnitStackPipeID)
        End Function
    End Class

    Public Function Run(ByVal mp As MonitoringPlan, _
                        ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                        ByVal rawHourlyData As Common.General.DPADictionary, _
                        ByVal conflicts As ConflictCollection) _
                        As Boolean
        Dim success As Boolean = True

        '--------------------------------------------------------------------------------
        'Organize op-time DPAs
        '--------------------------------------------------------------------------------
        Dim optimeDpaList As ICollection(Of OpTimeDPAInfo) = Nothing
        ' Uses And rather than AndAlso so that every step runs even after an earlier failure;
        ' success only accumulates the results.
        success = success _
                    And _
                  GetOpTimeDPAsForEachUnit(mp, breezeRecords, rawHourlyData, optimeDpaList)

        '--------------------------------------------------------------------------------
        'For each unit/stack/pipe, check that fuel times add up to unit time
        '--------------------------------------------------------------------------------
        For Each optimeInfo As OpTimeDPAInfo In optimeDpaList
            ' Each unit is checked even when an earlier unit or the gathering step failed.
            success = success _
                        And _
                      CheckForConflicts(mp, breezeRecords, optimeInfo, conflicts)
        Next  'optimeInfo

        Return success
    End Function

#Region "Helpers..."
    Private Function GetOpTimeDPAsForEachUnit(ByVal mp As MonitoringPlan, _
                                              ByVal breezeRecords _
                                              As BreezeHourlyConfigDictionary, _
                                              ByVal rawHourlyData As Common.General.DPADictionary, _
                                              ByRef optimeDpaList _
                                              As ICollection(Of OpTimeDPAInfo)) _
                                              As Boolean
        Dim success As Boolean = True

        ' Keyed by OpTimeDPAInfo.AssembleKey. Dictionary.Add throws if two unit op-time records
        ' share the same ORIS and unit ID.
        Dim dict As New Dictionary(Of String, OpTimeDPAInfo)

        'Find Unit Op-time parameters
        For Each rec As BreezeHourlyConfigRecord In breezeRecords.Values
            If rec.ORIS = mp.ORISCode_() AndAlso rec.IsUSPOpTime() Then
                Dim unitOpTimeDpa As Common.General.IDPANumeric = _
                    TryCast(rawHourlyData.ItemOrNothing(rec.ItemName), _
                              Common.General.IDPANumeric)
                If unitOpTimeDpa Is Nothing Then
                    RaiseMessage(SeverityLevel.Warning, _
                                 "BCC-0163", _
                                 "Can't check fuel op-time against " _
                                     & "unit/pipe op-time because DPA is missing.", _
                                 "Key=" & rec.ItemName)
                    ' A unit without a series gets no entry, so each of its fuel records later
                    ' fails the lookup and warns as well.
                    success = False
                    Continue For
                End If

                Dim info As New OpTimeDPAInfo(rec)
                info.UnitOpTimeDPA = unitOpTimeDpa
                dict.Add(info.Key, info)
            End If
        Next

        'Find fuel op-times
        For Each rec As BreezeHourlyConfigRecord In breezeRecords.Values
            If rec.ORIS = mp.ORISCode_() AndAlso rec.IsFuelOpTime() Then
                Dim info As OpTimeDPAInfo = Nothing
                ' Depends on the unit pass above having completed, because fuel records only
                ' attach to existing entries.
                If Not dict.TryGetValue(OpTimeDPAInfo.AssembleKey(rec), info) Then
                    RaiseMessage(SeverityLevel.Warning, _
                                 "BCC-0164", _
                                 "Can't run fuel range check because " _
                                     & "a fuel op-time BreezeHourly record exists " _
                                     & "without a corresponding unit/pipe op-time " _
                                     & "record.", _
                                 "Key=" & rec.ItemName)
                    success = False
                    Continue For
                End If

                Dim fuelOpTimeDpa As Common.General.IDPANumeric = _
                    TryCast(rawHourlyData.ItemOrNothing(rec.ItemName), _
                            Common.General.IDPANumeric)
                If fuelOpTimeDpa Is Nothing Then
                    RaiseMessage(SeverityLevel.Warning, _
                                 "BCC-0165", _
                                 "Can't run fuel range check " _
                                     & "because fuel op-time DPA is missing.", _
                                 "Key=" & rec.ItemName)
                    success = False
                    Continue For
                End If

                ' Dictionary.Add throws if the same unit has two fuel op-time records with the
                ' same fuel type.
                info.FuelOpTimeDPAs.Add(rec.FuelType, fuelOpTimeDpa)
            End If
        Next

        ' Returned even after warnings, so Run still checks every unit that was collected.
        optimeDpaList = dict.Values

        Return success
    End Function

    Private Function CheckForConflicts(ByVal mp As MonitoringPlan, _
                                       ByVal breezeRecords _
                                           As BreezeHourlyConfigDictionary, _
                                       ByVal optimeInfo As OpTimeDPAInfo, _
                                       ByVal conflicts As ConflictCollection) _
                                       As Boolean
        Dim success As Boolean = True

        '--------------------------------------------------------------------------------
        'Check for nulls is done elsewhere (UnitOrPipeOpTimeCheck.CheckOpTimeDPAVsMPList())
        '--------------------------------------------------------------------------------

        Dim unitOpTimeDpa As Common.General.IDPANumeric = optimeInfo.UnitOpTimeDPA

        ' A unit with no fuel series has nothing to compare, and that counts as success.
        If optimeInfo.FuelOpTimeDPAs.Count < 1 Then
            Return True
        End If

        '--------------------------------------------------------------------------------
        'Find corresponding breeze record for unit/stack/pipe op-time.
        '--------------------------------------------------------------------------------
        Dim unitOpTimeBreezeRec As BreezeHourlyConfigRecord = _
            breezeRecords.ItemOrNothing(unitOpTimeDpa.Key)
        ' The unit record is looked up by the series' Key.
        If unitOpTimeBreezeRec Is Nothing Then
            RaiseMessage(SeverityLevel.Warning, _
                         "BCC-0166", _
                         "Can't check fuel op-time against " _
                             & "unit op-time because unit op-time " _
                             & "record is missing.", _
                         "Key=" & unitOpTimeDpa.Key)
            Return False
        End If

        '--------------------------------------------------------------------------------
        'Prepare affected items list for conflicts on this unit/stack/pipe.
        '--------------------------------------------------------------------------------
        Dim affectedItemNames(0 To optimeInfo.FuelOpTimeDPAs.Count) _
            As OneConflict.OneConflictItemName
        ' The array has Count + 1 slots: slot 0 holds the unit series and each fuel series
        ' follows. The array is used only for the total-below-unit conflict.
        affectedItemNames(0) = New OneConflict.OneConflictItemName(unitOpTimeDpa.Key, True, False)

        Dim itemNamesIndex As Integer = 1
        For Each opTime As Common.General.IDPANumeric In _
                optimeInfo.FuelOpTimeDPAs.Values
            affectedItemNames(itemNamesIndex) = _
                New OneConflict.OneConflictItemName(opTime.Key, True, False)
            itemNamesIndex += 1
        Next  'opTime

        '--------------------------------------------------------------------------------
        'Pick an hour, and add up the times from each fuel type
        '--------------------------------------------------------------------------------
        For iopTime As Integer = 0 To unitOpTimeDpa.Count - 1

            '--------------------------------------------------------------------------------
            'If unit op-time is null, don't bother with this hour.
            '--------------------------------------------------------------------------------

            Dim unitOpTime As Common.General.TermiteDecimal = _
                unitOpTimeDpa.GetValue_Decimal(iopTime)

            If unitOpTime.IsNull Then
                Continue For
            End If

            '--------------------------------------------------------------------------------
            'Sum up fuel op-times for all fuel types
            '--------------------------------------------------------------------------------

            Dim fuelOpTimeSum As Decimal = 0D
            Dim numFuelTypesOperating As Integer = 0

            For Each fuelOpTimeDpa As Common.General.IDPANumeric In _
                optimeInfo.FuelOpTimeDPAs.Values

                Dim fuelOpTime As Common.General.TermiteDecimal = _
                    fuelOpTimeDpa.GetValue_Decimal(iopTime)

                ' Null and zero fuel times are neither counted nor summed. An hour with unit time
                ' 0 and no running fuel therefore matches no branch below and raises no conflict.
                If Not fuelOpTime.IsNull AndAlso fuelOpTime.Value > 0 Then
                    numFuelTypesOperating += 1
                    fuelOpTimeSum += fuelOpTime.Value
                End If
            Next

            '--------------------------------------------------------------------------------
            'Confirm that the sum of all fuel times equals the unit op-time.
            '--------------------------------------------------------------------------------

            If numFuelTypesOperating = 1 Then
                ' With exactly one fuel running, its time must equal the unit time in either
                ' direction. For example, gas 0.75 against unit 1.00 gives a conflict, and the
                ' inner loop reports just the one positive fuel.
                If fuelOpTimeSum <> unitOpTime.Value Then
                    'Only report the conflict once.
                    For Each fuelOpTimeDpa As Common.General.IDPANumeric In _
                            optimeInfo.FuelOpTimeDPAs.Values
                        Dim fuelOpTime As Common.General.TermiteDecimal = _
                            fuelOpTimeDpa.GetValue_Decimal(iopTime)
                        If fuelOpTime.ValueOrZero > 0 Then
                            Dim affectedItemNames3(0 To 1) As OneConflict.OneConflictItemName
                            affectedItemNames3(0) = _
                                New OneConflict.OneConflictItemName(fuelOpTimeDpa.Key, True, False)
                            affectedItemNames3(1) = _
                                New OneConflict.OneConflictItemName(unitOpTimeDpa.Key, True, False)
                            Dim breezeRec As BreezeHourlyConfigRecord = _
                                breezeRecords.ItemOrNothing(fuelOpTimeDpa.Key)

                            conflicts.Add("BCC-0167", _
                                          String.Format(cSingleFuelTimeNotEqualToUnitTime, _
                                                        breezeRec.UserFriendlyItemName, _
                                                        fuelOpTime, _
                                                        unitOpTimeBreezeRec.UserFriendlyItemName, _
                                                        unitOpTime), _
                                          ConflictSeverity.Serious, _
                                          unitOpTimeDpa.TimestampForIndex(iopTime), _
                                          affectedItemNames3)
                        End If
                    Next
                End If


            ElseIf fuelOpTimeSum > unitOpTime.Value Then
                ' With several fuels whose sum exceeds the unit time, only fuels that each exceed
                ' the unit time on their own are reported. For example, 0.6 + 0.6 against 1.00
                ' exceeds the total but yields no conflict.
                For Each fuelOpTimeDpa As Common.General.IDPANumeric In _
                        optimeInfo.FuelOpTimeDPAs.Values

                    Dim fuelOpTime As Common.General.TermiteDecimal = _
                        fuelOpTimeDpa.GetValue_Decimal(iopTime)

                    If Not fuelOpTime.IsNull AndAlso fuelOpTime.Value > unitOpTime.Value Then
                        Dim affectedItemNames2(0 To 1) As OneConflict.OneConflictItemName
                        affectedItemNames2(0) = _
                            New OneConflict.OneConflictItemName(fuelOpTimeDpa.Key, True, False)
                        affectedItemNames2(1) = _
                            New OneConflict.OneConflictItemName(unitOpTimeDpa.Key, True, False)
                        Dim breezeRec As BreezeHourlyConfigRecord = _
                            breezeRecords.ItemOrNothing(fuelOpTimeDpa.Key)

                        conflicts.Add("BCC-0168", _
                                      String.Format(cFuelTimeExceedsUnitTime, _
                                                    breezeRec.UserFriendlyItemName, _
                                                    fuelOpTime, _
                                                    unitOpTimeBreezeRec.UserFriendlyItemName, _
                                                    unitOpTime), _
                                      ConflictSeverity.Serious, _
                                      unitOpTimeDpa.TimestampForIndex(iopTime), _
                                      affectedItemNames2)
                    End If
                Next

            ElseIf fuelOpTimeSum < unitOpTime.Value Then
                ' A total below the unit time is reported once per hour and lists every series of
                ' the unit. For example, 0.25 + 0.25 against 1.00 reports 0.50. This branch also
                ' covers an hour with positive unit time and no fuel running, which reports a
                ' total of 0.
                conflicts.Add("BCC-0169", _
                              String.Format(cTotalFuelTimeLessThanUnitTime, _
                                            fuelOpTimeSum, _
                                            unitOpTimeBreezeRec.UserFriendlyItemName, _
                                            unitOpTime), _
                              ConflictSeverity.Serious, _
                              unitOpTimeDpa.TimestampForIndex(iopTime), _
                              affectedItemNames)
            End If
        Next  'iopTime

        Return success
    End Function
#End Region
End Module
