' Checks, hour by hour, that the operating times reported for the units, common stacks and common
' pipes of one monitoring plan agree with each other. Run first builds one entry per
' unit/stack/pipe op-time record of the plan's ORIS and attaches that location's fuel op-time
' DPAs, keyed by fuel. It then passes each entry, together with the full list, to
' CheckForConflicts. For each hour that has a value, CheckForConflicts compares the entry with the
' locations the plan links to it for that hour. Mismatches become Serious conflicts. Missing
' inputs raise warnings and make Run return False, but the remaining checks still run.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlMonPlan

Friend Module UnitStackPipeTimeCheck
  Const cUnitTimeExceedsPipeTime = "{0} ({1:0.00) for pipe {2} exceeds total unit usage ({3:0.00)."
  Const cPipeTimeExceedsUnitTime = "{0} ({1:0.00} for unit {2} exceeds total pipe usage ({3:0.00)."
  Const cStackTimeExceedsUnitTime = "{0} ({1:0.00}) for stack {2} exceeds total unit usage ({3:0.00})."
  Const cUnitTimeExceedsStackTime = "{0} ({1:0.00}) for unit {2} exceeds total stack usage ({3:0.00})."
  ''' <summary>
  ''' Placeholders: {0} is the fuel op-time item's friendly name, {1} the unit's fuel time, {2} the
  ''' unit ID, {3} the fuel and {4} the summed pipe fuel time.
  ''' </summary>
  Const cUnitFuelTimeExceedsPipeFuelTime = "{0} ({1:0.00}) for unit {2} exceeds total {3} usage ({4:0.00})."

  ''' <summary>
  ''' Placeholders: {0} is the pipe fuel item's friendly name, {1} the fuel and {2} the pipe ID.
  ''' </summary>
  Const cUsedPipeFuelNotFoundInUnits = "{0} (fuel {1} from pipe {2} is not used in any units)."

  ' Return false if any of the unit op-time DPAs are missing.
  Private Function GetOpTimeDPAsForEachUnit(mp As MonitoringPlan, breezeRecords As BreezeHourlyConfigDictionary, rawHourlyData As DPADictionary, ByRef optimeDpaList As ICollection(Of OpTimeDPAInfo)) As Boolean
    ' Set to False when any DPA or matching record is missing, but both loops keep going so every
    ' other usable entry is still collected.
    Dim allOK = True

    ' Add unit op-time DPAs
    Dim tempDict As New Dictionary(Of String, OpTimeDPAInfo)
    For Each rec As BreezeHourlyConfigRecord In breezeRecords.Values
      ' Only op-time records for this plan's ORIS become entries. A second record with the same
      ' ORIS and ID makes tempDict.Add throw, because Dictionary.Add rejects duplicate keys.
      If rec.ORIS = mp.ORISCode_ AndAlso rec.IsUSPOpTime() Then
        Dim op = TryCast(rawHourlyData.ItemOrNothing(rec.ItemName), IDPANumeric)
        If op Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0332", "Can't check fuel op-time against unit/pipe op-time because DPA is missing.", {"Key=" & rec.ItemName})
          allOK = False
        Else
          Dim info = New OpTimeDPAInfo(rec) With _
                     {.UnitOpTimeDPA = op}
          tempDict.Add(info.Key, info)
        End If
      End If
    Next

    ' Add fuel op-time DPAs for each unit
    For Each rec As BreezeHourlyConfigRecord In breezeRecords.Values
      ' This runs as a second pass, so every unit/stack/pipe entry already exists before fuel
      ' records are matched to it, whatever order breezeRecords yields.
      If rec.ORIS = mp.ORISCode_ AndAlso rec.IsFuelOpTime() Then
        Dim info As OpTimeDPAInfo = Nothing
        ' AssembleKey builds the same "ORIS.ID" key for a fuel record as for its location's
        ' op-time record, so this lookup joins the two.
        If Not tempDict.TryGetValue(OpTimeDPAInfo.AssembleKey(rec), info) Then
          MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0333", "Can't run fuel range check because a fuel op-time BreezeHourly record exists without a corresponding unit/pipe op-time record.", {"Key=" & rec.ItemName})
          allOK = False
        Else
          Dim op = TryCast(rawHourlyData.ItemOrNothing(rec.ItemName), IDPANumeric)
          If op Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0334", "Can't run fuel range check because fuel op-time DPA is missing.", {"Key=" & rec.ItemName})
            allOK = False
          Else
            ' Keyed by fuel type, so a second fuel op-time record with the same fuel at the same
            ' location makes Add throw.
            info.FuelOpTimeDPAs.Add(rec.FuelType, op)
          End If
        End If
      End If
    Next

    ' this is the return value
    optimeDpaList = tempDict.Values
    ' The caller receives the dictionary's values, one entry per location. An entry whose op-time
    ' DPA was missing is absent, and so are its fuel DPAs.
    Return allOK
  End Function

  Public Function Run(mp As MonitoringPlan, breezeRecords As BreezeHourlyConfigDictionary, rawHourlyData As DPADictionary, conflicts As ConflictCollection) As Boolean
    Dim allOK = True

    Dim optimeDPAList As ICollection(Of OpTimeDPAInfo) = Nothing
    ' And (not AndAlso) is used, so the per-entry checks still run when some DPAs were missing.
    allOK = allOK And GetOpTimeDPAsForEachUnit(mp, breezeRecords, rawHourlyData, optimeDPAList)

    ' Each entry is checked against the whole list, so every entry serves both as the subject of a
    ' check and as a contributor to other entries' sums.
    For Each optimeInfo In optimeDPAList
      allOK = allOK And CheckForConflicts(mp, breezeRecords, optimeInfo, optimeDPAList, conflicts)
    Next

    Return allOK
  End Function

  Private Function CheckForConflicts(mp As MonitoringPlan, breezeRecords As BreezeHourlyConfigDictionary, optimeInfo As OpTimeDPAInfo, optimeDPAInfoList As ICollection(Of OpTimeDPAInfo), conflicts As ConflictCollection) As Boolean
    Dim allOK = True
    Dim dpaEligible As IDPANumeric

    dpaEligible = optimeInfo.UnitOpTimeDPA

    ' Simplex plans return True without any comparison.
    If mp.IsSimplex_ Then
      ' No-op
      Return True
    End If

    Dim unitListDPA As DPA(Of List(Of String)) = Nothing
    Dim pipeListDPA As DPA(Of List(Of String)) = Nothing
    Dim stackListDPA As DPA(Of List(Of String)) = Nothing

    ' The linked lists depend on the location type. A stack or pipe gets the list of its units. A
    ' unit gets the lists of its pipes and its stacks. The lists are fetched as of the first
    ' timestamp of the op-time DPA.
    If UnitStackPipeIDFunctions.IsStackOrPipeID(optimeInfo.USPID) Then
      unitListDPA = mp.GetQuarterUnitIDListDPAForStackPipe(optimeInfo.USPID, dpaEligible.BeginDate)
    Else
      pipeListDPA = mp.GetQuarterPipeIDListDPAForUnit(optimeInfo.USPID, dpaEligible.BeginDate)
      stackListDPA = mp.GetQuarterStackIDListDPAForUnit(optimeInfo.USPID, dpaEligible.BeginDate)
    End If

    ' Get associated BreezeHourly record
    Dim breezeRec As BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(dpaEligible.Key)
    ' Without the op-time record for this entry's own DPA key, the whole entry is skipped and
    ' False is reported.
    If breezeRec Is Nothing Then
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "BCC-0335", "Can't check op-times against other op-times because unit op-time record is missing.", {"Key=" & dpaEligible.Key})
      Return False
    End If

    ' For each successful hour of this unit, check for conflicts.
    For ndx = 0 To dpaEligible.Count - 1
      ' Other functions check for no-data. This function just silently skips over situations where 
      ' any DPA associated with this timestamp has no data.
      Dim eligibleVal As TermiteDecimal = dpaEligible.GetValue_Decimal(ndx)

      ' The index ndx is used on every other op-time DPA too, so the checks rely on each DPA
      ' holding the same hour at the same index.
      If Not eligibleVal.IsNull Then
        Dim checkSum As Decimal = 0
        ' Values are read by index, but the linked ID lists are read by timestamp, because they
        ' can change within the quarter.
        Dim timestamp = dpaEligible.TimestampForIndex(ndx)

        Dim pipeIDList As IList(Of String) = Nothing
        Dim stackIDList As IList(Of String) = Nothing
        Dim unitIDList As IList(Of String) = Nothing

        If pipeListDPA IsNot Nothing Then pipeIDList = pipeListDPA.GetValue(timestamp)
        If stackListDPA IsNot Nothing Then stackIDList = stackListDPA.GetValue(timestamp)
        If unitListDPA IsNot Nothing Then unitIDList = unitListDPA.GetValue(timestamp)

        ' pipeIDList is set only when the entry is a unit.
        If pipeIDList IsNot Nothing AndAlso pipeIDList.Count > 0 Then
          '----------------------------------------------------------------------------------------------------
          ' This section checks for unit fuel times exceeding pipe fuel times, for each pipe
          '----------------------------------------------------------------------------------------------------
          ' For every different fuel associated with Eligible:

          For Each key In optimeInfo.FuelOpTimeDPAs.Keys
            Dim testFuelDPA As IDPANumeric = optimeInfo.FuelOpTimeDPAs(key)
            Dim testFuelVal As TermiteDecimal = testFuelDPA.GetValue_Decimal(ndx)

            If Not testFuelVal.IsNull Then
              checkSum = 0
              ' Get the sum of all other *unit* DPAs with that fuel
              For Each testFuelOtherInfo In optimeDPAInfoList
                ' Expecting a commonPipeID, use this logic
                If pipeIDList.Contains(testFuelOtherInfo.USPID) AndAlso
                   testFuelOtherInfo.FuelOpTimeDPAs.ContainsKey(key) Then
                  Dim addValDec = testFuelOtherInfo.FuelOpTimeDPAs(key).GetValue_Decimal(ndx)
                  ' Only positive pipe values count, so a blank or negative pipe fuel time adds
                  ' nothing. Example: unit gas time 1.00, pipe CP1 gas 0.25, pipe CP2 gas 0.50
                  ' gives checkSum 0.75, and 1.00 > 0.75 raises BCC-0336.
                  If Not addValDec.IsNull AndAlso addValDec.Value > 0 Then
                    checkSum += addValDec.Value
                  End If
                End If
              Next

              If testFuelVal.Value > checkSum Then
                ' Raise conflict
                Dim suppressKeys As New List(Of OneConflict.OneConflictItemName)
                ' The suppress keys start with the unit's own fuel DPA, followed by every pipe
                ' fuel DPA that went into the sum.
                suppressKeys.Add(New OneConflict.OneConflictItemName(optimeInfo.FuelOpTimeDPAs(key).Key, True, False))

                For Each checkSumInfo In optimeDPAInfoList
                  If pipeIDList.Contains(checkSumInfo.USPID) AndAlso
                     checkSumInfo.FuelOpTimeDPAs.ContainsKey(key) Then
                    suppressKeys.Add(New OneConflict.OneConflictItemName(checkSumInfo.FuelOpTimeDPAs(key).Key, True, False))
                  End If
                Next

                ' The message text reads UserFriendlyItemName from this record, so the record must
                ' exist for the fuel op-time key.
                Dim fuelOpTimeRec = breezeRecords.ItemOrNothing(optimeInfo.FuelOpTimeDPAs(key).Key)

                conflicts.Add("BCC-0336",
                              String.Format(cUnitFuelTimeExceedsPipeFuelTime,
                                            fuelOpTimeRec.UserFriendlyItemName,
                                            testFuelVal.Value, optimeInfo.USPID, key.ToString(), checkSum),
                                            ConflictSeverity.Serious,
                                            timestamp,
                                            suppressKeys.ToArray())
              End If

            End If
          Next
        End If

        ' unitIDList holds the unit list from unitListDPA, so it is set only for stack or pipe
        ' entries.
        If UnitStackPipeIDFunctions.IsCommonPipeID(optimeInfo.USPID) AndAlso unitIDList IsNot Nothing AndAlso unitIDList.Count > 0 Then
          '----------------------------------------------------------------------------------------------------
          ' This section checks that every pipe fuel is used in a unit, for the common pipe
          '----------------------------------------------------------------------------------------------------
          ' For every different fuel associated with Eligible:
          For Each key In optimeInfo.FuelOpTimeDPAs.Keys
            ' force the pipe value to be >= 0, don't accept blank pipe fuel value.
            ' Assume that "blank" equals zero.
            Dim testFuelDPA As IDPANumeric = optimeInfo.FuelOpTimeDPAs(key)

            ' A blank pipe fuel value counts as zero and is skipped, so only a pipe fuel that has
            ' time in this hour needs a unit.
            If Not testFuelDPA.GetValue_Decimal(ndx).IsNullOrZero Then
              ' Get the sum of all other *unit* DPAs with that fuel
              checkSum = 0
              For Each testFuelOtherInfo In optimeDPAInfoList
                ' Expecting a commonPipeID, use this logic
                If unitIDList.Contains(testFuelOtherInfo.USPID) AndAlso
                   testFuelOtherInfo.FuelOpTimeDPAs.ContainsKey(key) Then
                  ' Only the presence of a nonzero unit value matters. The loop stops at the first
                  ' one, so checkSum is either 0 or that single value, and negatives count as
                  ' present too.
                  Dim addValDec = testFuelOtherInfo.FuelOpTimeDPAs(key).GetValue_Decimal(ndx)
                  If Not addValDec.IsNull AndAlso addValDec.Value <> 0 Then
                    checkSum += addValDec.Value
                    Exit For
                  End If
                End If
              Next

              ' checkSum is still 0 only when no linked unit reported this fuel in this hour, and
              ' that raises BCC-0239.
              If checkSum = 0 Then
                ' Raise conflict
                Dim suppressKeys As New List(Of OneConflict.OneConflictItemName)
                suppressKeys.Add(New OneConflict.OneConflictItemName(optimeInfo.FuelOpTimeDPAs(key).Key, True, False))

                For Each checkSumInfo In optimeDPAInfoList
                  If unitIDList.Contains(checkSumInfo.USPID) AndAlso
                     checkSumInfo.FuelOpTimeDPAs.ContainsKey(key) Then
                    suppressKeys.Add(New OneConflict.OneConflictItemName(checkSumInfo.FuelOpTimeDPAs(key).Key, True, False))
                  End If
                Next

                Dim fuelOpTimeRec = breezeRecords.ItemOrNothing(optimeInfo.FuelOpTimeDPAs(key).Key)

                conflicts.Add("BCC-0239",
                              String.Format(cUsedPipeFuelNotFoundInUnits,
                                            fuelOpTimeRec.UserFriendlyItemName,
                                            key.ToString(), optimeInfo.USPID),
                              ConflictSeverity.Serious, timestamp, suppressKeys.ToArray)
              End If
            End If
          Next
        End If

        ' For a common stack, the stack's own op-time is compared with the summed op-time of the
        ' units that are linked to it in this hour.
        If UnitStackPipeIDFunctions.IsCommonStackID(optimeInfo.USPID) AndAlso unitIDList IsNot Nothing AndAlso unitIDList.Count > 0 Then
          '----------------------------------------------------------------------------------------------------
          ' This section checks for stack time exceeding unit time, for each unit
          '----------------------------------------------------------------------------------------------------
          ' Sum unit op-time
          checkSum = 0
          ' Each listed unit adds its op-time's GetValueOrDefault, so a unit with a missing value
          ' adds only that default. Example: stack 1.00 against units 0.50 and 0.25 gives a sum of
          ' 0.75, and the check raises BCC-0337.
          For Each otherInfo In optimeDPAInfoList
            If unitIDList.Contains(otherInfo.USPID) Then
              ' Expecting a commonPipeID, use this logic
              checkSum += otherInfo.UnitOpTimeDPA.GetValue_Decimal(ndx).GetValueOrDefault
            End If
          Next

          If eligibleVal.Value > checkSum Then
            ' raise conflict
            Dim suppressKeys As New List(Of OneConflict.OneConflictItemName)
            ' The stack's DPA comes first in the suppress keys, followed by the op-time DPA of
            ' every unit that went into the sum.
            suppressKeys.Add(New OneConflict.OneConflictItemName(optimeInfo.UnitOpTimeDPA.Key, True, False))

            For Each checkSumInfo In optimeDPAInfoList
              If unitIDList.Contains(checkSumInfo.USPID) Then
                suppressKeys.Add(New OneConflict.OneConflictItemName(checkSumInfo.UnitOpTimeDPA.Key, True, False))
              End If
            Next

            Dim unitOpTimeRec = breezeRecords.ItemOrNothing(optimeInfo.UnitOpTimeDPA.Key)

            conflicts.Add("BCC-0337",
                          String.Format(cStackTimeExceedsUnitTime,
                                        unitOpTimeRec.UserFriendlyItemName,
                                        eligibleVal.Value, optimeInfo.USPID, checkSum),
                          ConflictSeverity.Serious, timestamp, suppressKeys.ToArray())
          End If

        End If

        ' stackIDList is set only for a unit. The unit's op-time is compared with the summed
        ' op-time of its stacks in this hour.
        If stackIDList IsNot Nothing AndAlso stackIDList.Count > 0 Then
          '----------------------------------------------------------------------------------------------------
          ' This section checks for unit time exceeding stack time, for each stack
          '----------------------------------------------------------------------------------------------------
          ' Sum stack op-time
          checkSum = 0
          For Each otherInfo In optimeDPAInfoList
            ' A stack's op-time sits in UnitOpTimeDPA like any other location's. Example: unit
            ' 1.00 against a single stack at 0.80 gives 1.00 > 0.80, which raises BCC-0338.
            If stackIDList.Contains(otherInfo.USPID) Then
              ' No common pipe ID exists. Expect one or more stack IDs, only  
              checkSum += otherInfo.UnitOpTimeDPA.GetValue_Decimal(ndx).GetValueOrDefault
            End If
          Next

          If eligibleVal.Value > checkSum Then
            ' Raise conflict
            Dim suppressKeys As New List(Of OneConflict.OneConflictItemName)
            suppressKeys.Add(New OneConflict.OneConflictItemName(optimeInfo.UnitOpTimeDPA.Key, True, False))

            For Each checkSumInfo In optimeDPAInfoList
              If stackIDList.Contains(checkSumInfo.USPID) Then
                suppressKeys.Add(New OneConflict.OneConflictItemName(checkSumInfo.UnitOpTimeDPA.Key, True, False))
              End If
            Next

            Dim unitOpTimeRec = breezeRecords.ItemOrNothing(optimeInfo.UnitOpTimeDPA.Key)

            conflicts.Add("BCC-0338",
                          String.Format(cUnitTimeExceedsStackTime,
                                        unitOpTimeRec.UserFriendlyItemName,
                                        eligibleVal.Value, optimeInfo.USPID, checkSum),
                          ConflictSeverity.Serious, timestamp, suppressKeys.ToArray())
          End If
        End If

      End If

    Next ndx

    ' The early exit above is the only place in this function that returns False. A raised
    ' conflict does not change the result.
    Return allOK
  End Function

  ''' <summary>
  ''' Holds one location's op-time DPA and its fuel op-time DPAs. GetOpTimeDPAsForEachUnit fills it,
  ''' and CheckForConflicts reads it.
  ''' </summary>
  Private Class OpTimeDPAInfo
    Public ReadOnly Key As String
    Public ReadOnly ORIS As Integer
    Public ReadOnly USPID As String

    ''' <summary>
    ''' Set with the object initializer when the entry is created, and never left Nothing for
    ''' entries that are returned.
    ''' </summary>
    Public UnitOpTimeDPA As IDPANumeric
    ''' <summary>
    ''' Maps fuel type to that fuel's op-time DPA at this location. CheckForConflicts compares
    ''' entries that share a fuel key.
    ''' </summary>
    Public FuelOpTimeDPAs As New Dictionary(Of String, IDPANumeric)

    Public Sub New(rec As BreezeHourlyConfigRecord)
      Key = AssembleKey(rec)
      ORIS = rec.ORIS
      USPID = rec.UnitStackPipeID
    End Sub

    ''' <summary>
    ''' The ORIS is zero-padded to six digits. For example, ORIS 3 with ID "CP1" gives "000003.CP1",
    ''' and fuel records produce the same key as their location's record.
    ''' </summary>
    Public Shared Function AssembleKey(rec As BreezeHourlyConfigRecord) As String
      Return String.Format("{0:000000}.{1}", rec.ORIS, rec.UnitStackPipeID)
    End Function


  End Class

End Module
