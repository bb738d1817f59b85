Imports Lantarel.Common.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlMonPlan

''' <summary>
''' Shared members only. The private constructor stops instances from being created.
''' </summary>
Friend Class UnmonitoredBypassStackCheck
  Private Sub New()
  End Sub
  Const cBypassStackStatusIsNull = "{0} is blank. Use 1 for unmonitored bypass stack in use, or 0 otherwise."
  Const cBypassStackInUse = "Will report MPC and/or MER because an unmonitored bypass stack was used during the hour."

  Public Shared Function Run(mp As MonitoringPlan, breezeRecords As BreezeHourlyConfigDictionary, rawHourlyData As DPADictionary, conflicts As ConflictCollection) As Boolean
    Dim allGood As Boolean = True    ' Code logically starts as True, goes to False after first error
    Dim dpaEligibleOpTime As IDPANumeric = Nothing
    Dim dpaBypassStackStatus As IDPANumeric = Nothing

    ' We are iterating over Breeze Hourly records.
    For Each record As BreezeHourlyConfigRecord In breezeRecords.Values
      ' Reset for each record so that one missing DPA does not skip the other records. allGood
      ' keeps the failure.
      Dim requirementOK As Boolean = True    ' We need to check if all of the DPAs exist that go into this check. 
      ' Used by ONLY THE CODE THAT GETS DPA's.
      If record.ORIS = mp.ORISCode_ Then

        If record.Parameter = BreezeHourlyParameterEnum.PercentLoad_BypassStackStatus OrElse
           record.Parameter = BreezeHourlyParameterEnum.HeatInput_BypassStackStatus Then

          ' Gather UnitOpTime & BypassStackStatus DPAs under the hood 

          ' First gather the current DPA that will be used in the following for loop.
          ' Do not bother if this is the same pipe as last time

          ' Requirement: 1 of 2: Gather UnitOpTime DPA from the hourly records
          Dim dpaKey = HourlyParameterFunctions.AssembleItemName(record.ORIS, record.UnitStackPipeID, BreezeHourlyParameterEnum.Unit_Time, Nothing)
          ' Reuses the op-time DPA while consecutive status records share a unit, stack or pipe. A
          ' failed lookup leaves it Nothing, so the next record tries again.
          If dpaEligibleOpTime Is Nothing OrElse Not dpaEligibleOpTime.Key = dpaKey Then
            ' We need to get a new UnitOpTime DPA for the most current UnitStackPipeID in the example of many BypassStackStatus records with the same Unit/Stack/Pipe but different fuel types so we do not need to reget it
            dpaEligibleOpTime = TryCast(rawHourlyData.ItemOrNothing(dpaKey), IDPANumeric)
            If dpaEligibleOpTime Is Nothing Then
              MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0467", "Can't check unmonitored bypass stack status because unit op-time DPA is missing.",
                                          {"Key=" & record.ItemName, "OpTimeKey=" & dpaKey})
              requirementOK = False
              allGood = False
            End If
          End If

          ' Requirement: 2 of 2: and PercentLoad_BypassStackStatus or the HeatInput_BypassStackStatus by MP Pipe/Fuel/Parameter/Span
          dpaBypassStackStatus = TryCast(rawHourlyData.ItemOrNothing(record.ItemName), IDPANumeric)
          If dpaBypassStackStatus Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0468", "Can't check unmonitored bypass stack status because status DPA is missing.",
                                        {"Key=" & record.ItemName})
            requirementOK = False
            allGood = False
          End If

          ' The span record depends on the status parameter: the load-based span for percent-load
          ' status, the heat-input-based span for heat-input status.
          Dim keyVmcPpm As String = Nothing
          If record.Parameter = BreezeHourlyParameterEnum.PercentLoad_BypassStackStatus Then
            keyVmcPpm = HourlyParameterFunctions.AssembleItemName(record.ORIS, record.UnitStackPipeID, BreezeHourlyParameterEnum.VolumetricFlow_LoadBasedSpan, Nothing)
          ElseIf record.Parameter = BreezeHourlyParameterEnum.HeatInput_BypassStackStatus Then
            keyVmcPpm = HourlyParameterFunctions.AssembleItemName(record.ORIS, record.UnitStackPipeID, BreezeHourlyParameterEnum.VolumetricFlow_HeatInputBasedSpan, Nothing)
          End If

          Dim breezeRecBypassVmc As BreezeHourlyConfigRecord = Nothing
          If requirementOK Then
            ' if we make it to here then we have a Unit-Op-Time DPA and a UnmonitoredBypassStackStatus 
            ' DPA to compare.
            breezeRecBypassVmc = breezeRecords.ItemOrNothing(keyVmcPpm)
            If breezeRecBypassVmc Is Nothing Then
              MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0483", "Can't check unmonitored bypass stack status because span record is missing.",
                                          {"Key=" & record.ItemName, "SpanKey=" & keyVmcPpm})
              requirementOK = False
              allGood = False
            End If
          End If

          If requirementOK Then
            CheckForConflicts(mp, record, breezeRecBypassVmc, dpaEligibleOpTime, dpaBypassStackStatus, conflicts)
          End If
        End If
      End If
    Next
    ' False means a DPA was missing. Conflicts found do not change it.
    Return allGood
  End Function

  Private Shared Sub CheckForConflicts(mp As MonitoringPlan,
                                       breezeRecBypassStatus As BreezeHourlyConfigRecord,
                                       breezeRecPpmVMC As BreezeHourlyConfigRecord,
                                       dpaOpTime As IDPANumeric,
                                       dpaUnmonitoredBypassStackStatus As IDPANumeric,
                                       conflicts As ConflictCollection)

    ' Blank-status conflicts suppress only the status record. The in-use note also suppresses the
    ' span record.
    Dim suppressKeysStatus() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(breezeRecBypassStatus.ItemName, True, False)}
    Dim suppressKeysPpm() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(breezeRecBypassStatus.ItemName, True, False),
                                                                New OneConflict.OneConflictItemName(breezeRecPpmVMC.ItemName, True, False)}
    For ndx = 0 To dpaOpTime.Count - 1

      Dim opTimeVal = dpaOpTime.GetValue_Decimal(ndx)
      ' A null op-time counts as zero, so only hours when the unit ran are checked.
      If opTimeVal.ValueOrZero > 0 Then
        ' The unit operated during this hour, so check the bypass stack status

        Dim timestampCurr = dpaOpTime.TimestampForIndex(ndx)

        Dim bypassStackStatusValue As TermiteDecimal = dpaUnmonitoredBypassStackStatus.GetValue_Decimal(ndx)
        ' A blank status raises an OnlineWarning. Any nonzero status counts as in use and raises
        ' an Info note. For example, 0 raises nothing and 1 raises BCC-0466.
        If bypassStackStatusValue.IsNull Then
          conflicts.Add("BCC-0465",
                        String.Format(cBypassStackStatusIsNull, breezeRecBypassStatus.UserFriendlyItemName),
                        ConflictSeverity.OnlineWarning,
                        timestampCurr,
                        suppressKeysStatus)
        ElseIf Convert.ToBoolean(bypassStackStatusValue.ValueOrZero) Then

          conflicts.Add("BCC-0466",
                        String.Format(cBypassStackInUse, breezeRecPpmVMC.UserFriendlyItemName),
                        ConflictSeverity.Info,
                        timestampCurr,
                        suppressKeysPpm)

        End If
      End If
    Next
  End Sub


End Class
