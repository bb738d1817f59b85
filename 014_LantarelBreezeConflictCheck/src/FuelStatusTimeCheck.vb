Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Common.General


''' <summary>
''' Routines to check fuel operating status flags against the fuel operating time DPAs
''' </summary>
Friend Module FuelStatusTimeCheck
    ' conflict message text 
    Private Const cTimeIsNonZero As String = "{0} ({1:0.00}) is online, but {2} MC ({3:00}) is offline."
    ''' <summary>
    ''' The op time is printed as a fixed 0.00 because this message is only raised when the op
    ''' time is zero. {2:00} pads the monitor code to two digits, so code 5 shows as 05.
    ''' </summary>
    Private Const cTimeIsZero As String = "{0} (0.00) is offline, but {1} MC ({2:00}) is online."
    ''' <summary>
    ''' Info-level text (BCC-0215). It is used only when a monitoring system is defined for the
    ''' hour, so substitution is expected rather than estimation.
    ''' </summary>
    Private Const cMissingData As String = "{0} is invalid. Missing data will be substituted."
    ''' <summary>
    ''' Used for Gas_UncertifiedFlowVMC records, whether or not a monitoring system is defined.
    ''' </summary>
    Private Const cUncertifiedFuelFlowValueRequired As String = _
        "{0} is online but invalid. A valid value is required for uncertified fuel flow. Estimate if necessary."
    ''' <summary>
    ''' Used when no monitoring system of the matching type is defined for the hour.
    ''' </summary>
    Private Const cMustEstimateMissingData As String = _
        "{0} is online but invalid. A valid value is required. Estimate if necessary."

    ''' <summary>
    ''' Run conflict check for all fuel flow parameters in BreezeHourly dictionary
    ''' </summary>
    ''' <param name="mp">Monitoring plan (needed for known dates of monitoring system)</param>
    ''' <param name="breezeRecords">Dictionary of Breeze records</param>
    ''' <param name="rawHourlyData">Dictionary of hourly DPAs</param>
    ''' <param name="conflicts">Conflict collection, to add conflicts to</param>
    ''' <returns>True if the conflict checks ran successfully, False otherwise.</returns>
    Public Function Run( _
                    ByVal mp As XmlMonPlan.MonitoringPlan, _
                    ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                    ByVal rawHourlyData As DPADictionary, _
                    ByVal conflicts As ConflictCollection _
            ) As Boolean

        ' Stays True only if every matching record found its DPAs and op-time record. One
        ' missing item makes the run False, but the loop still goes on to the other records.
        Dim result As Boolean = True

        ' Kept across iterations. It is looked up again only when the assembled key changes,
        ' so consecutive records with the same unit-stack-pipe and fuel type reuse it.
        Dim dpaFuelOpTime As IDPANumeric = Nothing

        For Each breezeRec As BreezeHourlyConfigRecord In breezeRecords.Values
            ' track success/failure of the conflict check for this breeze record
            Dim conflictCheckSuccessForThisBreezeRec As Boolean = True

            ' only check UnitStackPipe-fuel-level parameters (should all be DPANumeric)
            If breezeRec.ORIS <> mp.ORISCode_() Then Continue For
            ' Only the two gas flow parameters and the two uncertified-GCV gas-flow
            ' parameters are checked here.
            If Not breezeRec.Parameter = BreezeHourlyParameterEnum.Gas_FlowVMC AndAlso _
                Not breezeRec.Parameter = BreezeHourlyParameterEnum.Gas_UncertifiedFlowVMC AndAlso _
                Not breezeRec.Parameter = BreezeHourlyParameterEnum.GasFF_UncertifiedGCVQualifiedGas_SCFH AndAlso _
                Not breezeRec.Parameter = BreezeHourlyParameterEnum.GasFF_UncertifiedGCVQualifiedGas_SCFH_tentative Then Continue For

            ' assemble parts for the dictionary key of the DPA associated with this record
            Dim keyForFuelOpTime As String
            ' Gas flows pair with Gas_Time. Both uncertified-GCV gas flows pair with
            ' the uncertified-GCV op-time parameter. Fuel type is part of the key, so each
            ' fuel is compared with its own op time.
            If breezeRec.Parameter = BreezeHourlyParameterEnum.Gas_FlowVMC OrElse _
                breezeRec.Parameter = BreezeHourlyParameterEnum.Gas_UncertifiedFlowVMC Then
                keyForFuelOpTime = HourlyParameterFunctions.AssembleItemName( _
                                        breezeRec.ORIS, breezeRec.UnitStackPipeID, _
                                        BreezeHourlyParameterEnum.Gas_Time, breezeRec.FuelType)
            Else
                keyForFuelOpTime = HourlyParameterFunctions.AssembleItemName( _
                                        breezeRec.ORIS, breezeRec.UnitStackPipeID, _
                                        BreezeHourlyParameterEnum.GasFFOpTime_UncertifiedGCVQualifiedGas_Hr, breezeRec.FuelType)
            End If
            ' Find the fuel op time DPA if necessary
            If dpaFuelOpTime Is Nothing OrElse dpaFuelOpTime.Key <> keyForFuelOpTime Then
                ' TryCast gives Nothing when the stored item is not an IDPANumeric, so a
                ' non-numeric op-time item is reported the same way as a missing one.
                dpaFuelOpTime = TryCast(rawHourlyData.ItemOrNothing(keyForFuelOpTime), IDPANumeric)
                If dpaFuelOpTime Is Nothing Then
                    ' Didn't find the BreezeHourly parameter
                    MessageRaising.RaiseMessage(SeverityLevel.Serious, "BCC-0096", _
                                                "Can't run fuel status-usage time conflict check because fuel op-time DPA is missing.", _
                                                 New String() { _
                                                 "Key=" & breezeRec.ItemName, _
                                                 "OpTimeKey=" & keyForFuelOpTime} _
                                                )
                    conflictCheckSuccessForThisBreezeRec = False
                    result = False
                End If
            End If

            ' The op-time config record supplies the user-friendly name used in the conflict
            ' messages. It is looked up with the same key as the op-time DPA.
            Dim breezeRecFuelTime As BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(keyForFuelOpTime)
            If breezeRecFuelTime Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BCC-0097", _
                    "Can't run fuel status-usage time conflict check because fuel op-time BreezeHourly record is missing.", _
                     New String() {"Key=" & keyForFuelOpTime} _
                )
                conflictCheckSuccessForThisBreezeRec = False
                result = False
            End If

            ' Find the DPA of interest
            Dim dpaFuelFlow As IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(breezeRec.ItemName), IDPANumeric)
            If dpaFuelFlow Is Nothing Then
                ' Didn't find the BreezeHourly parameter
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BCC-0098", _
                                            "Can't run fuel status-usage time conflict check because fuel flow DPA is missing.", _
                                             New String() {"Key=" & breezeRec.ItemName} _
                                            )
                conflictCheckSuccessForThisBreezeRec = False
                result = False
            End If

            ' All three lookups run before this test, so every missing item for the record is
            ' reported in one pass.
            If conflictCheckSuccessForThisBreezeRec Then
                CheckForConflicts( _
                            mp, _
                            breezeRec, breezeRecFuelTime, dpaFuelOpTime, dpaFuelFlow, _
                            conflicts)
            End If

        Next breezeRec
        Return result
    End Function


    ''' <summary>
    ''' Compare the status flags in the suuplied DPA with the fuel op time
    ''' </summary>
    ''' <param name="mp">Monitoring plan, needed for MS known dates</param>
    ''' <param name="fuelFlowBreezeRec">The BreezeHourlyParameter whose status flags to check.</param>
    ''' <param name="fuelOpTimeBreezeRec">The BreezeHourlyParameter to compare the status flags with</param>
    ''' <param name="dpaFuelTime">DPA with unit operating time (must be same size as DPA of interest)</param>
    ''' <param name="dpaFuelFlow">The DPA of interest</param>
    ''' <param name="conflicts">The conflict collection to add the conflicts to</param>
    Private Sub CheckForConflicts( _
                    ByVal mp As XmlMonPlan.MonitoringPlan, _
                    ByVal fuelFlowBreezeRec As BreezeHourlyConfigRecord, _
                    ByVal fuelOpTimeBreezeRec As BreezeHourlyConfigRecord, _
                    ByVal dpaFuelTime As IDPANumeric, _
                    ByVal dpaFuelFlow As IDPANumeric, _
                    ByVal conflicts As ConflictCollection)

        ' assemble item names array for conflict
        Dim itemNames() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(fuelFlowBreezeRec.ItemName, _
                                                  False, _
                                                  True), _
                                              New OneConflict.OneConflictItemName(fuelOpTimeBreezeRec.ItemName, _
                                                  True, _
                                                  False)} ' must duplicate the values array in OneConflict
        ' Single-item list for the missing-data conflicts, which concern only the fuel flow.
        ' The two-item list above is used for the status/time mismatch conflicts.
        Dim itemNamesFuelFlow() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(fuelFlowBreezeRec.ItemName, _
                                                  True, _
                                                  True)}

        ' find the unitstackpipe
        Dim usp As IUnitStackPipe = mp.FindUnitStackPipe_(fuelFlowBreezeRec.UnitStackPipeID)

        ' determine ms type
        Dim isCemMethod1_VolumeFlowFuel As Boolean = _
            fuelFlowBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_FlowVMC OrElse _
            fuelFlowBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_UncertifiedFlowVMC
        ' Only the tentative uncertified-GCV parameter selects the parametric system type. The
        ' non-tentative one falls through to FFM_Thermal below.
        Dim isCemParametricMethod2_UncertifiedGCV_GasOilFlow As Boolean = False
        If Not isCemMethod1_VolumeFlowFuel Then
            isCemParametricMethod2_UncertifiedGCV_GasOilFlow = fuelFlowBreezeRec.Parameter = BreezeHourlyParameterEnum.GasFF_UncertifiedGCVQualifiedGas_SCFH_tentative
        End If

        ' Check for uncertified fuel flow
        Dim isUncertifiedGcvMethod = fuelFlowBreezeRec.Parameter = BreezeHourlyParameterEnum.Gas_UncertifiedFlowVMC

        ' The loop bound comes from the op-time DPA, while values are read from the fuel-flow
        ' DPA by the same index. Both DPAs must therefore cover the same hours.
        For i As Integer = 0 To dpaFuelTime.Count - 1
            ' This hour is passed as both start and end of the system-defined lookup, so the
            ' test covers that single hour.
            Dim tstamp As DateTime = dpaFuelFlow.TimestampForIndex(i)
            ' Updated 2017-03-30 to handle uncertified GCV measured gas/oil flow using Part 75 Appendix D fuel 
            ' flow-to-load test approved in 2016.
            dpaFuelFlow.GetVMC_DecimalMC(i)
            Dim monitorCode As MCFunctions.MCEnum = dpaFuelFlow.GetVMC_DecimalMC(i).MC

            ' ValueOrZero below treats a missing op time as 0, so a missing value with a
            ' monitor code that is not down raises BCC-0100.
            Dim fuelTimeHr As TermiteDecimal = dpaFuelTime.GetValue_Decimal(i)

            ' figure out MS is defined
            ' updated 2015-05 to handle monitoring parametric CEM on oil/gas flow per APO 1291 approvals
            Dim hasSystemDefined As Boolean = True
            ' When the unit-stack-pipe is not found in the plan, hasSystemDefined stays True.
            ' An invalid hour then gets the Info missing-data message rather than the estimate
            ' message.
            If Not usp Is Nothing Then
                If isCemMethod1_VolumeFlowFuel Then
                    hasSystemDefined = usp.IsMonitoringSystemDefined_(SystemTypeCodeType.GAS, fuelFlowBreezeRec.FuelType, tstamp, tstamp)
                ElseIf isCemParametricMethod2_UncertifiedGCV_GasOilFlow Then
                    hasSystemDefined = usp.IsMonitoringSystemDefined_(SystemTypeCodeType.GFM_UncertifiedGCV_ParametricMonitoring, fuelFlowBreezeRec.FuelType, tstamp, tstamp)
                Else
                    hasSystemDefined = usp.IsMonitoringSystemDefined_(SystemTypeCodeType.FFM_Thermal, fuelFlowBreezeRec.FuelType, tstamp, tstamp)
                End If
            End If

            ' Three exclusive cases, tested in order: time > 0 with monitor down; time = 0
            ' with monitor not down; time > 0 with a code that is neither down nor good. A
            ' negative time, or time > 0 with a good code, raises nothing. Example: 0.50 h
            ' with a down code gives "... (0.50) is online, but ... is offline."
            If fuelTimeHr.ValueOrZero > 0 AndAlso MCFunctions.IsMonitorCodeDown(monitorCode) Then
                conflicts.Add( _
                       "BCC-0099", _
                       String.Format(cTimeIsNonZero, _
                                     fuelOpTimeBreezeRec.UserFriendlyItemName, _
                                     fuelTimeHr.ToString(), _
                                     fuelFlowBreezeRec.UserFriendlyItemName, _
                                     CInt(monitorCode)), _
                        ConflictSeverity.Serious, _
                        dpaFuelFlow.TimestampForIndex(i), _
                        itemNames _
                      )

            ElseIf fuelTimeHr.ValueOrZero = 0 AndAlso Not MCFunctions.IsMonitorCodeDown(monitorCode) Then
                conflicts.Add( _
                       "BCC-0100", _
                       String.Format(cTimeIsZero, _
                                     fuelOpTimeBreezeRec.UserFriendlyItemName, _
                                     fuelFlowBreezeRec.UserFriendlyItemName, _
                                     CInt(monitorCode)), _
                        ConflictSeverity.Serious, _
                        dpaFuelFlow.TimestampForIndex(i), _
                        itemNames _
                      )

            ElseIf fuelTimeHr.ValueOrZero > 0 AndAlso Not (MCFunctions.IsMonitorCodeDown(monitorCode) OrElse MCFunctions.IsMonitorCodeGood(monitorCode)) Then
                ' Updated 2017-03-27 to provide special messages when the method is uncertified fuel flow 
                ' using SF6 tracer test approved in 2015.
                If isUncertifiedGcvMethod Then
                    ' Uncertified gas flow always requires a valid value, so this test
                    ' comes before the system-defined test.
                    conflicts.Add( _
                            "BCC-0474", _
                            String.Format(cUncertifiedFuelFlowValueRequired, _
                                          fuelFlowBreezeRec.UserFriendlyItemName), _
                             ConflictSeverity.Serious, _
                             dpaFuelFlow.TimestampForIndex(i), _
                             itemNamesFuelFlow _
                    )

                ElseIf hasSystemDefined Then
                    ' A defined system means missing data will be substituted, hence Info
                    ' severity.
                    conflicts.Add( _
                            "BCC-0215", _
                            String.Format(cMissingData, _
                                          fuelFlowBreezeRec.UserFriendlyItemName), _
                             ConflictSeverity.Info, _
                             dpaFuelFlow.TimestampForIndex(i), _
                             itemNamesFuelFlow _
                    )
                Else
                    ' No system is defined for this hour, so no substitution applies and the
                    ' value must be estimated.
                    conflicts.Add( _
                            "BCC-0430", _
                            String.Format(cMustEstimateMissingData, _
                                          fuelFlowBreezeRec.UserFriendlyItemName), _
                             ConflictSeverity.Serious, _
                             dpaFuelFlow.TimestampForIndex(i), _
                             itemNamesFuelFlow _
                    )
                End If
            End If

        Next

    End Sub

End Module
