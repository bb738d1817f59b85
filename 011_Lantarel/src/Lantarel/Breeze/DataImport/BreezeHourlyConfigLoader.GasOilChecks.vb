' Validates hourly Breeze configuration records against a monitoring plan for gas and oil
' fuel-flow parameters over the period firstTStamp to lastTStamp. Each check looks up a record in
' the BreezeHourlyConfigDictionary by ORIS code, unit/stack/pipe ID, parameter and, for gas, fuel
' code. It raises an error message when a required record is absent or a record contradicts the
' plan, and clears the Boolean result in those cases. Records that are present but not needed only
' get SetParameterToUnknown and leave the result as it was, so the records and the plan's
' unit/stack/pipe objects are modified as a side effect. CheckRecords_Oil makes two passes, first
' over every oil record and then over the plan's oil systems and primary oil fuels, handing each
' of the latter to CheckRecords_Oil_OneMonSystem.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.DataImport

    Partial Public Class BreezeHourlyConfigLoader

#Region " Checking the records (private methods) "

        ''' <summary>
        ''' Checks one gas monitoring system ms of usp, with every record keyed by ms.FuelCode_.
        ''' Each check runs even after an earlier one fails, so one call reports every problem. The
        ''' result is True only if no check set ok to False.
        ''' </summary>
        Private Shared Function CheckRecords_Gas_OneMonSystem(ByVal records As BreezeHourlyConfigDictionary, _
                                                              ByVal mp As XmlMonPlan.MonitoringPlan, _
                                                              ByVal firstTStamp As Date, _
                                                              ByVal lastTStamp As Date, _
                                                              ByVal usp As XmlMonPlan.IUnitStackPipe, _
                                                              ByVal ms As XmlMonPlan.MonitoringSystemData, _
                                                              ByVal isAEUsedForNOxRate As Boolean) As Boolean
            Dim ok As Boolean = True
            ' Held at True and never reassigned in this method, so each GAS record below is
            ' treated as required and its missing-record branch is the one that can fail.
            Dim isGasFlowMonitored As Boolean = True

            ' True when formula F-21D is defined for usp within firstTStamp..lastTStamp. It
            ' decides which of the two flow records is expected. The oil checks use a different
            ' test, the StackCorr2StdMET method.
            Dim isCorrToStdConditionsDefinedWithMethod As Boolean = _
                usp.IsFormulaDefined_(XmlMonPlan.EquationCodeType.F21D, firstTStamp, lastTStamp)

            Dim item As BreezeHourlyConfigRecord
            Dim flowVMCItem As BreezeHourlyConfigRecord
            Dim uncertifiedFlowVMCItem As BreezeHourlyConfigRecord

            Dim ok_FlowVMC As Boolean
            Dim isFlowVMCSupplied As Boolean

            Dim ok_UncertifiedFlowVMC As Boolean

            'check GAS(1).FLOWVMC vs. ...UNCERTIFIEDFLOWVMC
            flowVMCItem = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_FlowVMC, ms.FuelCode_)
            ' ItemOrNothing yields Nothing when no record matches the ORIS/unit/parameter/fuel
            ' key, so each presence flag comes from a Nothing test.
            ok_FlowVMC = Not (flowVMCItem Is Nothing)
            uncertifiedFlowVMCItem = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_UncertifiedFlowVMC, ms.FuelCode_)
            ok_UncertifiedFlowVMC = Not (uncertifiedFlowVMCItem Is Nothing)

            ' Exactly one of the two flow records must exist. If neither is present the result is
            ' BDI-0145, and if both are present it is BDI-0593. A single record falls through to
            ' the F-21D cross-check below.
            If Not ok_FlowVMC AndAlso Not ok_UncertifiedFlowVMC AndAlso isGasFlowMonitored Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0145", _
                            String.Format("The monitor plan indicates that gas flow is monitored, but Breeze GAS({0}).FLOWVMC record or GAS({0}).UNCERTIFIEDFLOWVMC is missing.", ms.FuelCode_), _
                            {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
                ok = False
            ElseIf ok_FlowVMC AndAlso ok_UncertifiedFlowVMC Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0593", _
                        String.Format("Found both GAS({0}).FLOWVMC and GAS({0}).UNCERTIFIEDFLOWVMC Breeze records, but only one is allowed.", ms.FuelCode_), _
                        {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
                ok = False
            ElseIf ok_FlowVMC OrElse ok_UncertifiedFlowVMC Then
                If isGasFlowMonitored Then
                    'cross-check 2 records
                    If ok_FlowVMC AndAlso isCorrToStdConditionsDefinedWithMethod Then
                        MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0594", _
                            String.Format("Found GAS({0}).FLOWVMC Breeze record, but formula F-21D is active, so Breeze expects uncertified fuel flow instead.", ms.FuelCode_), _
                            {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
                        ok = False
                    ElseIf ok_UncertifiedFlowVMC AndAlso Not isCorrToStdConditionsDefinedWithMethod Then
                        MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0595", _
                            String.Format("Found GAS({0}).UNCERTIFIEDFLOWVMC Breeze record, but formula F-21D is either not defined or not active, so uncertified fuel flow is not needed or allowed.", ms.FuelCode_), _
                            {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
                        ok = False
                    Else
                        'existing record is OK
                    End If
                Else
                    'report an error about the wrong record
                    If ok_FlowVMC Then
                        MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0146", _
                                    "A Breeze GAS(*).FLOWVMC record is defined, but the monitoring plan does not indicate that gas flow is used; record will be ignored.", _
                                    {"ItemName=" & flowVMCItem.ItemName})
                        ' A record that is present but not needed is neutralised instead of
                        ' failing the check, so ok is left unchanged.
                        flowVMCItem.SetParameterToUnknown()
                    End If
                    If ok_UncertifiedFlowVMC Then
                        MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0596", _
                                    "A Breeze GAS(*).UNCERTIFIEDFLOWVMC record is defined, but the monitoring plan does not indicate that gas flow is used; record will be ignored.", _
                                    {"ItemName=" & uncertifiedFlowVMCItem.ItemName})
                        uncertifiedFlowVMCItem.SetParameterToUnknown()
                    End If
                End If
            Else
                'both records are missing, but we handled this case above
            End If


            'check GAS(1).TIME
            item = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_Time, ms.FuelCode_)
            ' isFlowVMCSupplied is reused as a plain presence flag for each following parameter.
            ' It is overwritten before every block, so no value carries from one check to the
            ' next.
            isFlowVMCSupplied = Not (item Is Nothing)
            ' TIME, MID, GCV and GCVSOURCE follow the same pattern. A missing required record
            ' fails with its own error code, while a present but unneeded record is neutralised
            ' without failing.
            If Not isFlowVMCSupplied And isGasFlowMonitored Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0147", _
                            String.Format("The monitor plan indicates that gas flow is monitored, but Breeze GAS({0}).TIME record is missing.", ms.FuelCode_), _
                            {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
                ok = False
            ElseIf isFlowVMCSupplied And Not isGasFlowMonitored Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0148", _
                            "A Breeze GAS(*).TIME record is defined, but the monitoring plan does not indicate that gas flow is used; record will be ignored.", _
                            {"ItemName=" & item.ItemName})
                item.SetParameterToUnknown()
            Else
                'either both defined and gas excepted, or both not defined and gas not excepted: all is fine
            End If

            'check GAS(1).MID
            item = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_MID, ms.FuelCode_)
            isFlowVMCSupplied = Not (item Is Nothing)
            If Not isFlowVMCSupplied And isGasFlowMonitored Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0149", _
                            String.Format("The monitor plan indicates that gas flow is monitored, but Breeze GAS({0}).MID record is missing.", ms.FuelCode_), _
                            {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
                ok = False
            ElseIf isFlowVMCSupplied And Not isGasFlowMonitored Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0150", _
                            "A Breeze GAS(*).MID record is defined, but the monitoring plan does not indicate that gas flow is used; record will be ignored.", _
                            {"ItemName=" & item.ItemName})
                item.SetParameterToUnknown()
            Else
                'either both defined and gas excepted, or both not defined and gas not excepted: all is fine
            End If

            'check GAS(1).GCV
            item = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_GCV, ms.FuelCode_)
            ' GCV and GCVSOURCE are checked independently, so one can pass while the other fails,
            ' each raising its own code.
            isFlowVMCSupplied = Not (item Is Nothing)
            If Not isFlowVMCSupplied And isGasFlowMonitored Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0151", _
                            String.Format("The monitor plan indicates that gas flow is monitored, but Breeze GAS({0}).GCV record is missing.", ms.FuelCode_), _
                            {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
                ok = False
            ElseIf isFlowVMCSupplied And Not isGasFlowMonitored Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0152", _
                            "A Breeze GAS(*).GCV record is defined, but the monitoring plan does not indicate that gas flow is used; record will be ignored.", _
                            {"ItemName=" & item.ItemName})
                item.SetParameterToUnknown()
            Else
                'either both defined and gas excepted, or both not defined and gas not excepted: all is fine
            End If

            'check GAS(1).GCVSOURCE
            item = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_GCVSource, ms.FuelCode_)
            isFlowVMCSupplied = Not (item Is Nothing)
            If Not isFlowVMCSupplied And isGasFlowMonitored Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0153", _
                            String.Format("The monitor plan indicates that gas flow is monitored, but Breeze GAS({0}).GCVSOURCE record is missing.", ms.FuelCode_), _
                            {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
                ok = False
            ElseIf isFlowVMCSupplied And Not isGasFlowMonitored Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0154", _
                            "A Breeze GAS(*).GCVSOURCE record is defined, but the monitoring plan does not indicate that gas flow is used; record will be ignored.", _
                            {"ItemName=" & item.ItemName})
                item.SetParameterToUnknown()
            Else
                'either both defined and gas excepted, or both not defined and gas not excepted: all is fine
            End If

            'check GAS(1).MDPSTART
            item = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_MDPStart, ms.FuelCode_)
            isFlowVMCSupplied = Not (item Is Nothing)
            ' MDPSTART adds a third branch. When the record is present and required, its
            ' DataSourceDate is added to usp.MDPStartDates_ for this fuel, which changes the plan
            ' object beyond this call.
            If Not isFlowVMCSupplied And isGasFlowMonitored Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0155", _
                            String.Format("The monitor plan indicates that gas flow is monitored, but Breeze GAS({0}).MDPSTART record is missing.", ms.FuelCode_), _
                            {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
                ok = False
            ElseIf isFlowVMCSupplied And Not isGasFlowMonitored Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0156", _
                            String.Format("A Breeze GAS({0}).MDPSTART record is defined, but the monitoring plan does not indicate that gas flow is used; record will be ignored.", ms.FuelCode_), _
                            {"ItemName=" & item.ItemName})
                item.SetParameterToUnknown()
            ElseIf isFlowVMCSupplied And isGasFlowMonitored Then
                'register the start date of the missing data procedure for this fuel
                usp.MDPStartDates_.Fuel(ms.FuelCode_, True).Add(item.DataSourceDate)
            Else
                'either both defined and gas excepted, or both not defined and gas not excepted: all is fine
            End If


            'check GAS(1).AEPARAMSTATUS
            item = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Gas_AEParamStatus, ms.FuelCode_)
            isFlowVMCSupplied = Not (item Is Nothing)
            ' AEPARAMSTATUS depends on isAEUsedForNOxRate, not on the gas-flow flag. If present
            ' without Appendix E, it is neutralised without failing; if missing with Appendix E,
            ' it fails as BDI-0158. The other two combinations pass.
            If isFlowVMCSupplied AndAlso Not isAEUsedForNOxRate Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0157", _
                            String.Format("A Breeze GAS({0}).AEPARAMSTATUS record is defined, but the monitoring plan does not indicate that Appendix E is used; record will be ignored.", ms.FuelCode_), _
                            {"ItemName=" & item.ItemName})
                item.SetParameterToUnknown()
            ElseIf Not isFlowVMCSupplied Then
                'AE model status for gas is required only when Appendix E is used
                If isAEUsedForNOxRate Then
                    MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0158", _
                                String.Format("The monitor plan indicates that gas flow is monitored, but Breeze GAS({0}).AEPARAMSTATUS record is missing.", ms.FuelCode_), _
                                {"ORIS=" & mp.ORISCode_, "Unit ID=" & usp.ID_})
                    ok = False
                End If
            Else
                'all is fine
            End If
            ' False if any missing or conflicting record was found. Records that were only
            ' neutralised leave it True.
            Return ok
        End Function

        ''' <summary>
        ''' Validates oil records for the whole plan in two passes and returns True only if no check
        ''' in either pass failed. The first pass checks each oil record against its own
        ''' unit/stack/pipe. The second walks the plan and checks each overlapping oil system and
        ''' each primary oil fuel that has no flow system.
        ''' </summary>
        Private Shared Function CheckRecords_Oil(ByVal records As BreezeHourlyConfigDictionary, _
                                                 ByVal mp As XmlMonPlan.MonitoringPlan, _
                                                 ByVal firstTStamp As Date, _
                                                 ByVal lastTStamp As Date) As Boolean

            Dim ok As Boolean = True

            'check units and pipes of each oil breeze record
            For Each item As BreezeHourlyConfigRecord In records.Values
                ' The dictionary holds records of every parameter group, and only those in the Oil
                ' group are examined in this pass.
                If item.ParameterGroup = BreezeHourlyParameterGroupEnum.Oil Then
                    'Find the unit/pipe ID
                    Dim usp As XmlMonPlan.IUnitStackPipe = mp.FindUnitStackPipe_(item.UnitStackPipeID)
                    ' An unknown unit/pipe ID fails the check, neutralises the record and skips
                    ' the remaining checks for it, since each of them needs usp.
                    If usp Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0159", _
                            "Can't find unit/pipe.", {"ItemName=" & item.ItemName})
                        ok = False
                        item.SetParameterToUnknown() : Continue For
                    Else
                        'ok, continue to check usp...
                    End If

                    'check whether AD is used for fuel flow
                    Dim isAD_UsedForFuelFlow =
                        usp.IsMonMethodDefined_(XmlMonPlan.MonMethodCategory.FuelFlowAD, firstTStamp, lastTStamp) OrElse _
                        usp.IsMonMethodDefined_(XmlMonPlan.MonMethodCategory.FuelFlowFCM, firstTStamp, lastTStamp)
                    ' Either the AD or the FCM fuel-flow method category triggers this check. The
                    ' Appendix D system is tested only at firstTStamp and lastTStamp, and a system
                    ' found at either end satisfies it.
                    If isAD_UsedForFuelFlow Then
                        'check whether unitStackPipe has oil Appendix D system (at least one system must be defined, but can be retired)
                        If Not usp.IsADUsedForFuel_(item.FuelType, firstTStamp) AndAlso _
                           Not usp.IsADUsedForFuel_(item.FuelType, lastTStamp) Then
                            MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0160", _
                                "Can't find an Appendix D oil fuel flow monitoring system in the monitoring plan.", _
                                {"ItemName=" & item.ItemName})
                            ok = False
                            item.SetParameterToUnknown() : Continue For
                        End If
                    End If


                    'check whether correction to standard conditions is used
                    Dim isCorrToStdConditionsDefinedWithMethod As Boolean = _
                        usp.IsMonMethodDefined_(XmlMonPlan.MonMethodCategory.StackCorr2StdMET, firstTStamp, lastTStamp)

                    ' Correction to standard conditions is detected here from the StackCorr2StdMET
                    ' method. Once it is found, usp must be a unit rather than a stack or pipe,
                    ' and F-21D must be defined. For example, a pipe ID with the method defined
                    ' fails BDI-0331 even if F-21D is present.
                    If isCorrToStdConditionsDefinedWithMethod Then
                        'check that this is a unit, not a stack or pipe, and that it has F-21D defined
                        Dim isStackFlowDefinedByFormula As Boolean = _
                            Not Breeze.General.UnitStackPipeIDFunctions.IsStackOrPipeID(usp.ID_) And _
                            usp.IsFormulaDefined_(XmlMonPlan.EquationCodeType.F21D, firstTStamp, lastTStamp)

                        If Not isStackFlowDefinedByFormula Then

                            MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0331", _
                                "Can't find Formula F-21D in the monitoring plan.", _
                                {"ItemName=" & item.ItemName, "UnitID=" & usp.ID_})
                            ok = False
                            item.SetParameterToUnknown() : Continue For
                        End If

                        'if F-21D is used, one of the pipes of the unit must have an Appendix D system for this fuel

                        'get array of pipes of this unit
                        Dim pipeIDs As List(Of String) = mp.PipeIDsForUnit_(usp.ID_)
                        'iterate via pipes
                        Dim hasGasSystem As Boolean = False
                        ' Pipe IDs that FindStackPipe_ cannot resolve are skipped without a
                        ' message. The loop stops at the first pipe with an Appendix D system for
                        ' the record's fuel at either endpoint. An empty pipe list leaves
                        ' hasGasSystem False, which fails with BDI-0332.
                        For Each pipeID As String In pipeIDs
                            'find the real pipe in the monitoring plan
                            Dim pipe As IUnitStackPipe = mp.FindStackPipe_(pipeID)
                            If (Not pipe Is Nothing) Then
                                'accumulate the result: at least in the start OR end date, the fuel is monitored for some pipe of the unit
                                hasGasSystem = hasGasSystem OrElse _
                                               pipe.IsADUsedForFuel_(item.FuelType, firstTStamp) OrElse _
                                               pipe.IsADUsedForFuel_(item.FuelType, lastTStamp)
                            End If

                            If hasGasSystem Then Exit For
                        Next

                        If Not hasGasSystem Then
                            MessageRaising.RaiseMessage(SeverityLevel.Err, "BDI-0332", _
                                "Can't find an Appendix D gas fuel flow monitoring system in the monitoring plan.", _
                                {"ItemName=" & item.ItemName})
                            ok = False
                            item.SetParameterToUnknown() : Continue For
                        End If
                    End If

                End If
            Next

            'check every unitStackPipe in the monitoring plan
            For Each unitStackPipe As XmlMonPlan.IUnitStackPipe In mp.UnitsStacksPipes_

                ' Both method flags are computed once per unit/stack/pipe and passed to every oil
                ' check made for it in this iteration.
                Dim isADUsedForSO2 As Boolean = _
                    unitStackPipe.IsMonMethodDefined_(XmlMonPlan.MonMethodCategory.SO2_AD, firstTStamp, lastTStamp)

                Dim isAEUsedForNOxRate As Boolean = _
                    unitStackPipe.IsMonMethodDefined_(XmlMonPlan.MonMethodCategory.NOxRate_AE, firstTStamp, lastTStamp)

                'check every oil system of the unitStackPipe
                For Each oilSystem As XmlMonPlan.MonitoringSystemData In unitStackPipe.MonitoringSystemData
                    ' Closed-interval overlap test. With a period covering hours 100 to 200, a
                    ' system beginning at 200 is checked, while one beginning at 201 or ending at
                    ' 99 is not.
                    If oilSystem.IsOilFlowSystem_ Then
                        'check, if the date range intersects the observation period (closed period [begin, end])
                        If lastTStamp >= oilSystem.BeginDateHour_ AndAlso _
                           firstTStamp <= oilSystem.EndDateHour_ Then
                            ' A fuel carried by several overlapping oil systems of the same
                            ' unit/stack/pipe is checked once per system.
                            ok = ok And CheckRecords_Oil_OneMonSystem(records, mp, firstTStamp, lastTStamp, unitStackPipe, oilSystem.FuelCode_, isADUsedForSO2, isAEUsedForNOxRate, False)
                        End If
                    End If
                Next

                'for units, check the primary oil fuels that have no fuel flow system
                If unitStackPipe.IsUnit_ Then
                    ' DirectCast throws InvalidCastException if an object reporting IsUnit_ True
                    ' is not a UnitData, so the loop depends on the two agreeing.
                    Dim unitData As XmlMonPlan.UnitData = DirectCast(unitStackPipe, XmlMonPlan.UnitData)

                    'iterate via UnitFuelData and handle oil records
                    For Each unitFuelRecord As XmlMonPlan.UnitFuelData In unitData.UnitFuelData
                        ' Only oil fuels with indicator P are considered here. A fuel with an OILV
                        ' or OILM system defined in the period is skipped by the test below.
                        If XmlMonPlan.FuelCodes.IsOil(unitFuelRecord.FuelCode_) AndAlso _
                           unitFuelRecord.IndicatorCode = XmlMonPlan.IndicatorCodeType.P Then
                            'does the unit have no fuel flow system for this fuel?
                            If Not unitData.IsMonitoringSystemDefined_(XmlMonPlan.SystemTypeCodeType.OILV, unitFuelRecord.FuelCode_, firstTStamp, lastTStamp) AndAlso _
                               Not unitData.IsMonitoringSystemDefined_(XmlMonPlan.SystemTypeCodeType.OILM, unitFuelRecord.FuelCode_, firstTStamp, lastTStamp) Then
                                ' The final True marks a fuel with no OILV or OILM system in the
                                ' period, unlike the per-system call above. As there, And keeps
                                ' checking every fuel after a failure.
                                ok = ok And CheckRecords_Oil_OneMonSystem(records, mp, firstTStamp, lastTStamp, unitStackPipe, unitFuelRecord.FuelCode_, isADUsedForSO2, isAEUsedForNOxRate, True)
                            End If
                        End If
                    Next
                End If
            Next
            ' The result accumulates across both passes, and nothing in the second pass can reset
            ' a failure from the first.
            Return ok
        End Function

#End Region

    End Class

End Namespace
