' Checks, for a multi-stack unit, that hourly monitor codes agree on whether readings are online.
' Run takes the Breeze config records for the plan's ORIS from monitoring-plan or QA sources,
' splits them into a calculated-rate group and a bypass group keyed by item name, and finds the
' unit op-time DPA. When op time has a nonzero value, GetDPAs fetches each group's DPAs and
' CheckHourlyMCsForStackOnlineConsistency compares their codes hour by hour, adding Serious
' conflicts. A missing DPA raises a warning and makes Run return False.
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.JsonMonPlan
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.SharedModels.Breeze

Friend Module MCPrimaryBypassCheck
    ''' <summary>
    ''' The arguments are the down item's name and code, then the up item's; the 00 format pads the
    ''' code to two digits, so MC 5 prints as 05.
    ''' </summary>
    Const cInconsistentMCs = "{0} monitor code (MC {1:00}) is offline but {2} monitor code (MC {3:00}) is online."

    Public Function Run(ByVal mp As MonitoringPlan, ByVal breezeRecords As BreezeHourlyConfigDictionary, ByVal rawHourlyData As DPADictionary, ByVal conflicts As ConflictList) As Boolean
        Dim result As Boolean = True

        Dim dpaOpTime As IDPANumeric
        Dim checkDPAs As Boolean

        Dim breezeRecordsPrimary As New Dictionary(Of String, BreezeHourlyConfigRecord) 'Unique on ItemName.
        Dim breezeRecordsBypass As New Dictionary(Of String, BreezeHourlyConfigRecord)
        ' Keeps the first bypass record seen; its ORIS and UnitStackPipeID later build the op-time
        ' key.
        Dim rec As BreezeHourlyConfigRecord = Nothing
        Dim dpaList As IList(Of IDPANumeric)
        Dim opTimeKey As String

        'No sense looking at units with no stacks.
        If Not mp.IsMultiStack Then Return result

        For Each bz As BreezeHourlyConfigRecord In breezeRecords.Values
            If bz.ORIS <> mp.OrisCode Then Continue For
            If (bz.DataSourceType <> DataSourceTypeEnum.MonitoringPlan) AndAlso (bz.DataSourceType <> DataSourceTypeEnum.QA) Then Continue For

            Select Case bz.Parameter
                Case BreezeHourlyParameterEnum.NOXR_LBSMMBTU_CALC_RATE, BreezeHourlyParameterEnum.SO2_LBSMMBTU_CALC_RATE, BreezeHourlyParameterEnum.CO2_TONSMMBTU_CALC_RATE, BreezeHourlyParameterEnum.CO2_PCT
                    ' Dictionary.Add throws ArgumentException on a repeated ItemName, so each item
                    ' name may appear only once per group.
                    breezeRecordsPrimary.Add(bz.ItemName, bz)

                Case BreezeHourlyParameterEnum.NOXR_LBSMMBTU_RATE_BYPASS, BreezeHourlyParameterEnum.SO2_LBSMMBTU_RATE_BYPASS, BreezeHourlyParameterEnum.CO2_TONSMMBTU_RATE_BYPASS, BreezeHourlyParameterEnum.CO2_PCT_BYPASS
                    breezeRecordsBypass.Add(bz.ItemName, bz)
                    If rec Is Nothing Then rec = bz

                Case Else
                    'Parameter is not of interest.
                    Continue For
            End Select
        Next

        ' Without bypass records there is nothing to check and rec is still Nothing, so returning
        ' here also keeps the key assembly below from reading a null record.
        If breezeRecordsBypass.Count = 0 Then Return result

        opTimeKey = HourlyParameterFunctions.AssembleItemName(rec.ORIS, CType(rec.UnitStackPipeID, Short), BreezeHourlyParameterEnum.OP_TIME, Nothing)
        dpaOpTime = TryCast(rawHourlyData.ItemOrNothing(opTimeKey), IDPANumeric)
        If dpaOpTime Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0475", "Can't check hourly data for per-stack MC consistency because unit op-time DPA is missing.", "OpTimeKey=" & opTimeKey)
            Return False
        End If
        ' If op time is null or zero for every hour, the per-hour comparison is skipped and Run
        ' returns True.
        checkDPAs = Not dpaOpTime.AreAllValuesNullOrZero

        If checkDPAs Then
            'For each different primary-bypass combo.

            result = GetDPAs(rawHourlyData, breezeRecordsPrimary, dpaList)
            ' The primary group is checked first; a missing DPA or failed check returns False
            ' before the bypass group is looked at.
            If Not result Then Return False
            result = CheckHourlyMCsForStackOnlineConsistency(dpaOpTime, breezeRecordsPrimary, dpaList, conflicts)
            If Not result Then Return False

            ' GetDPAs replaces dpaList with a fresh list, so the bypass check sees only bypass
            ' DPAs.
            result = GetDPAs(rawHourlyData, breezeRecordsBypass, dpaList)
            If Not result Then Return False
            result = CheckHourlyMCsForStackOnlineConsistency(dpaOpTime, breezeRecordsBypass, dpaList, conflicts)
            If Not result Then Return False
        End If

        Return result
    End Function

    Private Function GetDPAs(ByVal rawHourlyData As DPADictionary, ByVal breezeRecordsOneStack As IDictionary(Of String, BreezeHourlyConfigRecord), ByRef dpaListOneStack As IList(Of IDPANumeric)) As Boolean
        Dim result As Boolean = True
        Dim dpa As IDPANumeric

        ' The ByRef list is recreated on each call, holding only this group's DPAs in the
        ' dictionary's enumeration order.
        dpaListOneStack = New List(Of IDPANumeric)

        For Each rec As BreezeHourlyConfigRecord In breezeRecordsOneStack.Values
            dpa = rawHourlyData.ItemOrNothing(rec.ItemName) 'This will work for units (DPA is NDPA), and stacks (DPA is VDPA).
            ' A missing DPA marks the result False, but the loop goes on so each missing key gets
            ' its own warning.
            If dpa Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0476", "Can't check hourly data for per-stack MC consistency because DPA is missing.", "Key=" & rec.ItemName)
                result = False
            Else
                dpaListOneStack.Add(CType(dpa, IDPANumeric))
            End If
        Next

        Return result
    End Function

    Private Function CheckHourlyMCsForStackOnlineConsistency(ByVal dpaOpTime As IDPANumeric, ByVal breezeRecordsOneStack As IDictionary(Of String, BreezeHourlyConfigRecord), ByVal dpaListOneStack As IList(Of IDPANumeric), ByVal conflicts As ConflictList) As Boolean
        Dim result As Boolean = True
        ' An upper bound of Count - 1 gives an empty array for an empty list, which the Length
        ' check then returns on.
        Dim dpaList(dpaListOneStack.Count - 1) As IDPANumeric

        dpaListOneStack.CopyTo(dpaList, 0)
        If dpaList.Length = 0 Then Return result

        'Loop through all hours.
        For tIndex As Integer = 0 To dpaOpTime.Count - 1
            ' A null op-time value counts as zero, so that hour is skipped like a non-operating
            ' hour.
            Dim opHours As Decimal = dpaOpTime.GetValue_Decimal(tIndex).ValueOrZero

            If opHours > 0D Then
                'Unit is running.

                'Check for consistency.
                Dim mcFirst As MCFunctions.MCEnum = dpaList(0).GetMC(tIndex)

                ' Each other DPA is compared only with the first, which the messages call primary;
                ' with three DPAs the pairs are (0,1) and (0,2).
                For i As Integer = 1 To dpaList.Length - 1
                    Dim mcNext As MCFunctions.MCEnum = dpaList(i).GetMC(tIndex)
                    Dim isFirstDown As Boolean = MCFunctions.IsMonitorCodeDown(mcFirst)
                    Dim isNextDown As Boolean = MCFunctions.IsMonitorCodeDown(mcNext)

                    ' Xor is True only when exactly one of the two codes is down; both down or
                    ' both up adds nothing.
                    If isFirstDown Xor isNextDown Then
                        ' Relies on each DPA's Key equalling the ItemName it was fetched under;
                        ' otherwise the indexer throws KeyNotFoundException.
                        Dim recPrimary As BreezeHourlyConfigRecord = breezeRecordsOneStack(dpaList(0).Key)
                        Dim recBypass As BreezeHourlyConfigRecord = breezeRecordsOneStack(dpaList(i).Key)
                        Dim affectedItemNames() As OneConflict.OneConflictItemName = {
                            New OneConflict.OneConflictItemName(recPrimary.ItemName, False, True),
                            New OneConflict.OneConflictItemName(recBypass.ItemName, False, True)}

                        ' The branch sets the message order so the down item is named first: if
                        ' the first DPA is down with MC 5 and the other is up, the text opens with
                        ' the first item and MC 05.
                        If isFirstDown AndAlso Not isNextDown Then
                            'Primary is down, bypass is up!
                            conflicts.Add("BCC-0477", String.Format(cInconsistentMCs, recPrimary.UserFriendlyItemName, CInt(mcFirst), recBypass.UserFriendlyItemName, CInt(mcNext)), ConflictSeverity.Serious, dpaOpTime.TimestampForIndex(tIndex), affectedItemNames)
                        ElseIf isNextDown AndAlso Not isFirstDown Then
                            'Bypass is down, primary is up!
                            conflicts.Add("BCC-0478", String.Format(cInconsistentMCs, recBypass.UserFriendlyItemName, CInt(mcNext), recPrimary.UserFriendlyItemName, CInt(mcFirst)), ConflictSeverity.Serious, dpaOpTime.TimestampForIndex(tIndex), affectedItemNames)
                        End If
                    End If
                Next
            End If
        Next

        Return result
    End Function

End Module
