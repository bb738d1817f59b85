Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Common.General


''' <summary>
''' Checks for ''like-kind substitute analyzer'' periods from the data availability report.
''' </summary>
Public Class LKAnalyzerCheck

    ' Conflict message texts 
    Private Const cLKCIDWillBeReportedInsteadOfThisCID As String = "'{0}' will be reported instead of '{1}'."


    ''' <summary>
    ''' Run conflict check for all CID parameters in BreezeHourly dictionary, and like-kind
    ''' substitute analyzer usage information.
    ''' </summary>
    ''' <param name="mp">Monitoring plan (needed for known dates of monitoring system)</param>
    ''' <param name="breezeRecords">Dictionary of Breeze records</param>
    ''' <param name="rawHourlyData">Dictionary of hourly DPAs</param>
    ''' <param name="lkAnalyzerUsagePeriods">Collection of like-kind analyzer substitute usage periods</param>
    ''' <param name="conflicts">Conflict collection, to add conflicts to</param>
    ''' <returns>True if the conflict checks ran successfully, False otherwise.</returns>
    Public Shared Function Run( _
                    ByVal mp As XmlMonPlan.MonitoringPlan, _
                    ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                    ByVal rawHourlyData As DPADictionary, _
                    ByVal lkAnalyzerUsagePeriods As IList(Of General.ILKAnalyzerUsagePeriod), _
                    ByVal conflicts As ConflictCollection _
            ) As Boolean

        ' False if any CID record lacked its op-time or CID DPA. The remaining records are
        ' still checked.
        Dim result As Boolean = True

        ' With no usage periods nothing can conflict, so the check succeeds without examining
        ' any records.
        If lkAnalyzerUsagePeriods Is Nothing OrElse lkAnalyzerUsagePeriods.Count = 0 Then Return True

        ' Kept across iterations and looked up again only when the key changes. The key has no
        ' fuel type, so all CID records of one unit-stack-pipe share one op-time DPA.
        Dim dpaOpTime As IDPANumeric = Nothing
        For Each breezeRec As BreezeHourlyConfigRecord In breezeRecords.Values
            ' track success/failure of the conflict check for this breeze record
            Dim conflictCheckSuccessForThisBreezeRec As Boolean = True

            ' only check UnitStackPipe-level parameters (should all be DPAString)
            If breezeRec.ORIS <> mp.ORISCode_() Then Continue For
            ' Only the CID parameters are checked.
            If Not breezeRec.IsCID Then Continue For

            ' Note - FlowUnit parameters don't have corresponding analyzer time DPAs
            Dim keyForOpTime As String = HourlyParameterFunctions.AssembleItemName( _
                                    breezeRec.ORIS, breezeRec.UnitStackPipeID, _
                                    BreezeHourlyParameterEnum.Unit_Time, Nothing)
            ' Find the op time DPA if necessary
            If dpaOpTime Is Nothing OrElse dpaOpTime.Key <> keyForOpTime Then
                dpaOpTime = TryCast(rawHourlyData.ItemOrNothing(keyForOpTime), IDPANumeric)
                If dpaOpTime Is Nothing Then
                    ' Didn't find the BreezeHourly parameter
                    MessageRaising.RaiseMessage(SeverityLevel.Serious, "BCC-0302", _
                                                "Can't run LK CID check because unit op-time DPA is missing.", _
                                                 New String() { _
                                                 "Key=" & breezeRec.ItemName, _
                                                 "OpTimeKey=" & keyForOpTime} _
                                                )
                    conflictCheckSuccessForThisBreezeRec = False
                    result = False
                End If
            End If

            ' Find the DPA of interest
            Dim dpaCID As IDPA = rawHourlyData.ItemOrNothing(breezeRec.ItemName)
            If dpaCID Is Nothing Then
                ' Didn't find the BreezeHourly parameter
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BCC-0303", _
                                            "Can't run LK CID check because DPA is missing.", _
                                             New String() {"Key=" & breezeRec.ItemName} _
                                            )
                conflictCheckSuccessForThisBreezeRec = False
                result = False
            End If

            ' Both lookups run first, so both missing items for a record are reported
            ' together.
            If conflictCheckSuccessForThisBreezeRec Then
                CheckForConflicts( _
                    breezeRec, dpaCID, dpaOpTime, lkAnalyzerUsagePeriods, _
                    conflicts)
            End If

        Next breezeRec
        Return result
    End Function


    ''' <summary>
    ''' Compares original values to the like-kind substitute code values, and assigns conflict info
    ''' messages, if needed.
    ''' </summary>
    ''' <param name="cidBreezeRec">The primary, secondary, or tertiary CID parameter to have LK substitutes applied</param>
    ''' <param name="dpaCID">The CID DPA to have LK substitutes applied</param>
    ''' <param name="dpaOpTime">The unit or stack op-time DPA corresponding to the paramter (<c>Nothing</c> to skip op-time test for default parameters)</param>
    ''' <param name="lkAnalyzerUsagePeriods">Collection of like-kind analyzer substitute usage periods.</param>
    ''' <param name="conflicts">The collection of conflicts that we're populating (as passed to the calling routine)</param>
    Private Shared Sub CheckForConflicts( _
                    ByVal cidBreezeRec As BreezeHourlyConfigRecord, _
                    ByVal dpaCID As IDPA, _
                    ByVal dpaOpTime As IDPANumeric, _
                    ByVal lkAnalyzerUsagePeriods As IList(Of General.ILKAnalyzerUsagePeriod), _
                    ByVal conflicts As ConflictCollection)

        ' assemble item names array for conflict
        Dim itemNames() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(cidBreezeRec.ItemName, True, False)} ' must duplicate the values array in OneConflict

        ' Each period is applied separately. Overlapping periods with the same original CID
        ' each add their own conflict for the same hour.
        For Each usagePeriod As General.ILKAnalyzerUsagePeriod In lkAnalyzerUsagePeriods
            ' Do not apply usage period past end date of data set
            Dim searchStart As DateTime = usagePeriod.FirstDateHour
            Dim searchEnd As DateTime = usagePeriod.LastDateHour
            ' Clamp the period to the DPA's range so GetValue is only asked for hours it
            ' holds. Example: a period 01:00 to 23:00 on a DPA ending at 10:00 is searched
            ' 01:00 to 10:00. A period wholly outside the range leaves start after end, and
            ' the loop does not run.
            If searchStart < dpaCID.BeginDate Then searchStart = dpaCID.BeginDate
            If searchEnd > dpaCID.EndDate Then searchEnd = dpaCID.EndDate
            Dim hour As DateTime = searchStart
            Do While hour <= searchEnd
                ' One Info conflict is added for each operating hour whose CID equals the
                ' period's original CID.
                If (dpaOpTime Is Nothing OrElse dpaOpTime.GetValue_Decimal(hour).ValueOrZero > 0D) AndAlso _
                   CStr(dpaCID.GetValue(hour)) = usagePeriod.OriginalCID Then
                    conflicts.Add( _
                           "BCC-0304", _
                           String.Format(cLKCIDWillBeReportedInsteadOfThisCID, usagePeriod.LikeKindCID, usagePeriod.OriginalCID), _
                           ConflictSeverity.Info, _
                           hour, _
                           itemNames _
                         )
                End If
                ' Steps one hour at a time. searchEnd itself is included in the search.
                hour = hour.AddHours(1)
            Loop
        Next usagePeriod
    End Sub

End Class
