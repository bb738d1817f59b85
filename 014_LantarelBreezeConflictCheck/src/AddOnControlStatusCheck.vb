Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlMonPlan

''' <summary>
''' Checks each unit's hourly NOx and SO2 add-on control status against its operating time. A
''' status of 1 means the add-on controls operated properly; any other value makes the emissions
''' report substitute MPC/MER for the hour.
''' </summary>
Module AddOnControlStatusCheck

    ''' <summary>
    ''' Filled by String.Format with the item's user-friendly name as {0}; CheckForConflicts uses it
    ''' for code BCC-0481 when an operating hour has no status value.
    ''' </summary>
    Private Const cStatusIsNull As String = "{0} is blank. Use 1 when the add-on controls operated properly, or 0 otherwise."
    ''' <summary>
    ''' {0} is the item's user-friendly name and {1} the status value that was not 1, so a status of
    ''' 0 reads as "... (0): add-on controls ...".
    ''' </summary>
    Private Const cControlsNotOperating As String = "{0} ({1}): add-on controls did not operate properly, so MPC/MER will be reported for substituted hours."

    ''' <summary>
    ''' Returns False when a status or op-time DPA is missing; the other records are still checked.
    ''' </summary>
    Public Function Run(ByVal mp As MonitoringPlan, ByVal breezeRecords As BreezeHourlyConfigDictionary, ByVal rawHourlyData As DPADictionary, ByVal conflicts As ConflictCollection) As Boolean
        ' Starts True and only ever turns False, once any status record lacks a DPA; the loop
        ' still checks every later record.
        Dim result As Boolean = True
        ' Kept across loop passes so that status records of the same unit that come one after
        ' another share one op-time lookup, for example a NOx and an SO2 status record of the same
        ' unit.
        Dim dpaOpTime As IDPANumeric = Nothing

        For Each statusRec As BreezeHourlyConfigRecord In breezeRecords.Values
            ' Records of other plants in the dictionary are skipped; only those whose ORIS matches
            ' the monitoring plan are checked.
            If statusRec.ORIS <> mp.ORISCode_ Then Continue For
            If statusRec.Parameter <> BreezeHourlyParameterEnum.Unit_NOxControlStatus AndAlso _
               statusRec.Parameter <> BreezeHourlyParameterEnum.Unit_SO2ControlStatus Then Continue For

            ' Reset for each record, so both missing-DPA warnings can be raised for the same
            ' record before it is skipped.
            Dim canContinue As Boolean = True
            ' The op-time key uses the status record's own ORIS and unit/stack/pipe ID with the
            ' Unit_Time parameter, so each status is paired with its own unit's operating time.
            Dim opTimeKey As String = HourlyParameterFunctions.AssembleItemName(statusRec.ORIS, statusRec.UnitStackPipeID, BreezeHourlyParameterEnum.Unit_Time, Nothing)
            ' A fresh lookup happens only when nothing is cached or the cached DPA belongs to
            ' another unit; after a failed lookup the cache is Nothing, so the next record tries
            ' again.
            If dpaOpTime Is Nothing OrElse dpaOpTime.Key <> opTimeKey Then
                ' TryCast gives Nothing when the stored item is not an IDPANumeric, and that case
                ' is treated the same as a missing item.
                dpaOpTime = TryCast(rawHourlyData.ItemOrNothing(opTimeKey), IDPANumeric)
                If dpaOpTime Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0479", "Can't check add-on control status because unit op-time DPA is missing.", _
                                                {"Key=" & statusRec.ItemName, "OpTimeKey=" & opTimeKey})
                    canContinue = False
                End If
            End If

            ' The status DPA is never cached; it is looked up for each record by that record's
            ' ItemName.
            Dim dpaStatus As IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(statusRec.ItemName), IDPANumeric)
            If dpaStatus Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0480", "Can't check add-on control status because status DPA is missing.", _
                                            {"Key=" & statusRec.ItemName})
                canContinue = False
            End If

            If canContinue Then
                ' Reached only when both DPAs were found, so CheckForConflicts can index both
                ' without null checks.
                CheckForConflicts(statusRec, dpaOpTime, dpaStatus, conflicts)
            Else
                result = False
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Only operating hours are checked; the op-time and status DPAs cover the same hours.
    ''' </summary>
    Private Sub CheckForConflicts(ByVal statusRec As BreezeHourlyConfigRecord, ByVal dpaOpTime As IDPANumeric, ByVal dpaStatus As IDPANumeric, ByVal conflicts As ConflictCollection)
        ' One item-name array is built per record and shared by every conflict raised for that
        ' record's hours.
        Dim itemNames As OneConflict.OneConflictItemName() = {New OneConflict.OneConflictItemName(statusRec.ItemName, True, False)}

        ' The loop runs over the op-time DPA's indexes, and each index is used directly on the
        ' status DPA; timestamps for conflicts come from the op-time DPA.
        For index As Integer = 0 To dpaOpTime.Count - 1
            ' ValueOrZero treats a null op time like zero, so hours with op time 0 or null are
            ' skipped, while an op time of 0.25 is checked.
            If dpaOpTime.GetValue_Decimal(index).ValueOrZero > 0 Then
                Dim status As TermiteDecimal = dpaStatus.GetValue_Decimal(index)
                If status.IsNull Then
                    conflicts.Add("BCC-0481", String.Format(cStatusIsNull, statusRec.UserFriendlyItemName), _
                                  ConflictSeverity.OnlineWarning, dpaOpTime.TimestampForIndex(index), itemNames)
                ElseIf status.Value <> 1D Then
                    ' A status of 1 raises nothing; any other value, such as 0 or 2, raises an
                    ' informational conflict naming that value.
                    conflicts.Add("BCC-0482", String.Format(cControlsNotOperating, statusRec.UserFriendlyItemName, status.Value), _
                                  ConflictSeverity.Info, dpaOpTime.TimestampForIndex(index), itemNames)
                End If
            End If
        Next
    End Sub

End Module
