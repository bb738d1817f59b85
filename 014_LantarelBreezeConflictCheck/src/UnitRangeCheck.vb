' Checks one quarter of hourly unit data from Breeze against the monitoring plan and expected
' ranges. Findings go into a ConflictCollection, and missing inputs raise error messages. Run
' takes each unit op-time record for the plan's ORIS as an anchor and passes that record's op-time
' series to a chain of per-parameter checks. Each check builds its own record key from the
' anchor's ORIS and unit/stack/pipe ID, fetches the matching hourly series and walks it by hour
' index, so every series is read as aligned with the op-time series. An hour counts as operating
' when its op time is above zero, and that choice sets serious versus offline severity throughout.
' Module level holds only message templates, so no state is shared between calls.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General

Module UnitRangeCheck

    Private Const cValueIsNull As String = "{0} is Null."
    Private Const cValueIsNegative As String = "{0} ({1}) is negative."
    Private Const cInvalidOpTime As String = "{0} must be between 0.00 and 1.00."
    Private Const cValueIsNullOrZero As String = "{0} is Null or zero."
    Private Const cValueIsZero As String = "{0} is zero."
    ''' <summary>
    ''' {0} is the item name, {1} the reported value, {2}-{3} the lower and upper bounds and {4} the
    ''' unit of measure; the load check fills {2} with 0 and {3} with the plan's maximum load.
    ''' </summary>
    Private Const cValueUnderRange As String = "{0} ({1}) is less than the expected range ({2}-{3} {4})."
    Private Const cValueOverRange As String = "{0} ({1}) is greater than the expected range ({2}-{3} {4})."
    Private Const cValueUnderRangeMP As String = "{0} ({1}) is less than the expected range ({2}-{3} {4}) defined in the monitoring plan."
    Private Const cValueOverRangeMP As String = "{0} ({1}) is greater than the expected range ({2}-{3} {4}) defined in the monitoring plan."
    Private Const cLoadOverRange As String = "{0} ({1}) is greater than the maximum load ({2} {3}) defined in the monitoring plan. The monitor plan should be changed accordingly."
    ''' <summary>
    ''' Filled with the item name, the hour's value, its unit of measure and the op-time item's
    ''' name, for offline hours whose value exceeds a threshold.
    ''' </summary>
    Private Const cDownWithHighValue As String = "{0} is rather high ({1} {2}), but {3} is 0.00."
    Private Const cInvalidFuelCode As String = "{0} '{1}' is not a valid fuel code."
    Private Const cNotDefinedInMP As String = "{0} '{1}' is not defined in the monitoring plan for this unit."
    Private Const cNotHIFormula As String = "Formula '{0}' is not a heat input formula in the monitoring plan."
    Private Const cFormulaNotActive As String = "Formula '{0}' is not active."
    Private Const cBoolValueIsNull As String = "{0} is Null, but must be 0 or 1."
    ''' <summary>
    ''' Used by the load bin check with the fixed bounds 1 and 10.
    ''' </summary>
    Private Const cBinOutsideRange As String = "{0} ({1}) is outside than the expected range ({2}-{3})."
    Private Const cBinNotOffline As String = "{0} ({1}) should be 1 when the unit is offline."
    ''' <summary>
    ''' {1} is the recomputed load sum rounded to a whole number and {2} the reported load.
    ''' </summary>
    Private Const cRecalculation As String = "Recalculated value for {0} of {1} does not match {2}."

    ''' <summary>
    ''' VB's And does not short-circuit, so every check below still runs after an earlier one has
    ''' returned False, and the overall result is False if any anchor or any check failed.
    ''' </summary>
    Public Function Run(ByVal mp As MonitoringPlan, ByVal breezeRecords As DataImport.BreezeHourlyConfigDictionary, ByVal rawHourlyData As Common.General.DPADictionary, ByVal conflicts As ConflictCollection) As Boolean
        Run = True
        ' Declared outside the loop; it is only read for anchors whose op-time series was found,
        ' because recOK is False otherwise and no check runs.
        Dim unitOpDuringQuarter As Boolean
        ' Every record is visited, but only those with the plan's ORIS and the Unit_Time parameter
        ' start a round of checks; the other records are reached through keys built from an
        ' anchor.
        For Each unitStartTimeBreezeRec As DataImport.BreezeHourlyConfigRecord In breezeRecords.Values
            Dim recOK As Boolean = True

            'other processing is based on OpTime, so check OpTime first
            Dim dpaOpTime As Common.General.IDPANumeric = Nothing

            'See if the record is a unit start time record, if so, ...
            If unitStartTimeBreezeRec.ORIS = mp.ORISCode_ AndAlso unitStartTimeBreezeRec.Parameter = DataImport.BreezeHourlyParameterEnum.Unit_Time Then
                ' TryCast yields Nothing both when the item is absent and when it is not a numeric
                ' series, and either case is reported as BCC-0170.
                dpaOpTime = TryCast(rawHourlyData.ItemOrNothing(unitStartTimeBreezeRec.ItemName), Common.General.IDPANumeric)

                If dpaOpTime Is Nothing Then  '... can't get the time dpa ...
                    Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
                     "BCC-0170", "Can't check hourly unit data because unit op-time DPA is missing.", _
                     New String() {"Key=" & unitStartTimeBreezeRec.ItemName})
                    recOK = False
                    Run = False
                Else
                    'get the unit's unitOpDuringQuarter flag
                    unitOpDuringQuarter = Not dpaOpTime.AreAllValuesNullOrZero()
                End If

                ' Looked up even when the op-time series is missing, so BCC-0170 and BCC-0171 can
                ' both be raised for the same anchor.
                Dim usp As IUnitStackPipe = mp.FindUnitStackPipe_(unitStartTimeBreezeRec.UnitStackPipeID)
                If usp Is Nothing Then    '... the UStack/Pipe ID isn't defined as a unit, ...
                    '... can't loop thru formulas and avoid checking formulas for the unit ...
                    Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
                     "BCC-0171", String.Format("Can't check hourly unit data because '{0}' is not a unit.", unitStartTimeBreezeRec.UnitStackPipeID), _
                     New String() {"Key=" & unitStartTimeBreezeRec.ItemName})
                    recOK = False
                    Run = False
                End If

                ' The checks run in this order on the same op-time series; each adds its own
                ' conflicts independently.
                If recOK Then
                    'now check all the records for this unit
                    Run = Run And RangeCheck.CheckOpTime(mp, unitStartTimeBreezeRec, dpaOpTime, conflicts, "BCC-0172")
                    ' Besides per-hour limits, this also compares load sums when the anchor's ID
                    ' is a common stack or pipe.
                    Run = Run And CheckRange_Load(mp, breezeRecords, unitStartTimeBreezeRec, usp, rawHourlyData, dpaOpTime, conflicts)
                    Run = Run And CheckRange_MATSLoad(mp, breezeRecords, unitStartTimeBreezeRec, dpaOpTime, rawHourlyData, conflicts)
                    Run = Run And CheckRange_HIRate(mp, breezeRecords, unitStartTimeBreezeRec, usp, rawHourlyData, dpaOpTime, unitOpDuringQuarter, conflicts)
                    Run = Run And CheckRange_HIRateFormulaID(mp, breezeRecords, unitStartTimeBreezeRec, usp, rawHourlyData, dpaOpTime, unitOpDuringQuarter, conflicts)
                    ' The three F-factor checks share RangeCheck.CheckFFactorValue and differ only
                    ' by parameter and location code.
                    Run = Run And RangeCheck.CheckFFactorValue(DataImport.BreezeHourlyParameterEnum.Unit_FdFactor, mp, breezeRecords, unitStartTimeBreezeRec, rawHourlyData, dpaOpTime, conflicts, "BCC-0173")
                    Run = Run And RangeCheck.CheckFFactorValue(DataImport.BreezeHourlyParameterEnum.Unit_FwFactor, mp, breezeRecords, unitStartTimeBreezeRec, rawHourlyData, dpaOpTime, conflicts, "BCC-0174")
                    Run = Run And RangeCheck.CheckFFactorValue(DataImport.BreezeHourlyParameterEnum.Unit_FcFactor, mp, breezeRecords, unitStartTimeBreezeRec, rawHourlyData, dpaOpTime, conflicts, "BCC-0175")
                    Run = Run And CheckRange_Bin(mp, breezeRecords, unitStartTimeBreezeRec, usp, rawHourlyData, dpaOpTime, conflicts)
                    Run = Run And CheckRange_FuelType(mp, breezeRecords, unitStartTimeBreezeRec, usp, rawHourlyData, dpaOpTime, conflicts)
                    ' Same pattern for the three bypass flags, each with its own location code.
                    Run = Run And CheckRange_Bypass(DataImport.BreezeHourlyParameterEnum.Unit_SO2Bypass, mp, breezeRecords, unitStartTimeBreezeRec, rawHourlyData, dpaOpTime, conflicts, "BCC-0176")
                    Run = Run And CheckRange_Bypass(DataImport.BreezeHourlyParameterEnum.Unit_NOxBypass, mp, breezeRecords, unitStartTimeBreezeRec, rawHourlyData, dpaOpTime, conflicts, "BCC-0177")
                    Run = Run And CheckRange_Bypass(DataImport.BreezeHourlyParameterEnum.cUnitHgRemovalBypass, mp, breezeRecords, unitStartTimeBreezeRec, rawHourlyData, dpaOpTime, conflicts, "BCC-0178")
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Runs the per-hour load checks against the plan's maximum load, then, for a common stack or
    ''' pipe, compares the reported load with the sum of op time times load over its load-based
    ''' units. Returns True early when no check applies and False when a required record or series
    ''' is missing.
    ''' </summary>
    Private Function CheckRange_Load(ByVal mp As MonitoringPlan, ByVal breezeRecords As DataImport.BreezeHourlyConfigDictionary, ByVal unitTimeBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal usp As IUnitStackPipe, ByVal rawHourlyData As Common.General.DPADictionary, ByVal dpaOpTime As Common.General.IDPANumeric, ByVal conflicts As ConflictCollection) As Boolean
        Dim recOK As Boolean = True
        ' AssembleItemName combines ORIS, unit/stack/pipe ID and parameter, so the load record is
        ' found from the anchor's identity rather than by scanning.
        Dim key As String = DataImport.HourlyParameterFunctions.AssembleItemName(unitTimeBreezeRec.ORIS, unitTimeBreezeRec.UnitStackPipeID, DataImport.BreezeHourlyParameterEnum.Unit_Load, Nothing)
        Dim loadBreezeRec As DataImport.BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(key)

        'first check that we have all the required info

        'get the unit's load MonitoringPlan and BreezeHourly record (and requested qtr)
        If loadBreezeRec Is Nothing Then
            'if missing, check if we have an non-load based unit
            If usp.IsUnit_() AndAlso CType(usp, UnitData).IsNonLoadBasedUnit_() Then
                'this is OK - don't need to validate
                Return True
            End If
            'can't get load ranges because BreezeHourly record is missing ...
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
             "BCC-0179", "Can't check range of hourly unit load data because BreezeHourly record is missing.", _
             New String() {"Key=" & key})
            recOK = False
            Return False
        End If

        ' A load record whose constant data source marks the unit as non-load-based also skips all
        ' load checks.
        If loadBreezeRec.DataSourceConstant = DataImport.DataSourceConstantEnum.cInputLoadNonLoadBased Then
            Return True
        End If

        'get the unit's hourly load timeseries (in BeezeHourlyDataDictionary)
        Dim dpaLoad As Common.General.IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(loadBreezeRec.ItemName), Common.General.IDPANumeric)
        If dpaLoad Is Nothing Then
            'can't get values because DPA is missing
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
             "BCC-0180", "Can't check range of hourly unit load data because DPA is missing.", _
             New String() {"Key=" & loadBreezeRec.ItemName})
            recOK = False
            Return False
        End If

        'get the current unit's max-load timeseries
        Dim dpaMonUnitMaxLoad As Common.General.DPA(Of MonitoringLoadData) = usp.GetMonitoringLoadDPAForQuarter_(dpaOpTime.BeginDate)
        If dpaMonUnitMaxLoad Is Nothing Then
            'can't get values because DPA is missing
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
             "BCC-0181", "Can't check range of hourly unit load data because max unit load data is missing.", _
             New String() {"Key=" & loadBreezeRec.ItemName})
            recOK = False
            Return False
        End If

        Dim comboLoadItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(loadBreezeRec.ItemName, True)}
        ' The per-hour checks only add conflicts and return nothing, so they never change recOK.
        CheckRange_Load_Hours(unitTimeBreezeRec, loadBreezeRec, dpaOpTime, _
         dpaLoad, dpaMonUnitMaxLoad, conflicts)

        'now check the sum of load*hours for common pipe/stacks
        Dim dpaOtherUSPs As Common.General.DPA(Of List(Of String)) = Nothing
        Dim extraTimes As Dictionary(Of String, Common.General.IDPANumeric) = Nothing
        Dim extraLoads As Dictionary(Of String, Common.General.IDPANumeric) = Nothing

        Dim unitLoadBased As Boolean = False
        Dim otherUnits As List(Of String) = Nothing
        ' The sum check applies only when the anchor ID is not a unit but a common pipe or common
        ' stack ID.
        If (Not usp.IsUnit_()) AndAlso (UnitStackPipeIDFunctions.IsCommonPipeID(usp.ID_()) OrElse UnitStackPipeIDFunctions.IsCommonStackID(usp.ID_())) Then
            ' otherUnits lists every unit tied to the stack/pipe at any time from the first
            ' op-time hour to the quarter's last date and time, while dpaOtherUSPs gives the unit
            ' list hour by hour for the sums.
            otherUnits = mp.UnitIDsForStackPipe_(usp.ID_, dpaOpTime.BeginDate, CalendarRoutines.GetLastDateTimeInQuarter(dpaOpTime.BeginDate))  'uses the common utility function
            dpaOtherUSPs = mp.GetQuarterUnitIDListDPAForStackPipe(usp.ID_, dpaOpTime.BeginDate)
            For Each unit As String In otherUnits
                Dim unitIsLoadBased As Boolean = False
                ' A unit ID the plan cannot find is treated as not load-based and gets no series
                ' here.
                Dim usprec As UnitData = mp.FindUnit_(unit)
                If Not usprec Is Nothing Then
                    unitIsLoadBased = usprec.IsLoadBased_()
                End If
                unitLoadBased = If(unitLoadBased, True, unitIsLoadBased)
                If unitIsLoadBased Then
                    Dim keyU As String = DataImport.HourlyParameterFunctions.AssembleItemName( _
                     mp.ORISCode_, unit, DataImport.BreezeHourlyParameterEnum.Unit_Load, Nothing)
                    Dim loadRecU As DataImport.BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(keyU)
                    Dim keyT As String = DataImport.HourlyParameterFunctions.AssembleItemName( _
                     mp.ORISCode_, unit, DataImport.BreezeHourlyParameterEnum.Unit_Time, Nothing)
                    Dim timeRecU As DataImport.BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(keyT)
                    ' Missing records for one unit raise BCC-0236 and skip that unit; the loop
                    ' continues with the others.
                    If loadRecU Is Nothing OrElse timeRecU Is Nothing Then
                        'can't get load*hour record ...
                        Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
                         "BCC-0236", "Can't check range of hourly stack/pipe load because BreezeHourly record is missing.", _
                         New String() {"Load Key=" & keyU, "Time Key=" & keyT})
                        recOK = False
                    Else
                        Dim dpaLoadU As Common.General.IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(loadRecU.ItemName), Common.General.IDPANumeric)
                        Dim dpaTimeU As Common.General.IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(timeRecU.ItemName), Common.General.IDPANumeric)
                        If dpaLoadU Is Nothing OrElse dpaTimeU Is Nothing Then
                            'can't get load*hour values ...
                            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
                             "BCC-0237", "Can't check range of hourly stack/pipe load because DPA is missing.", _
                             New String() {"Load Key=" & keyU, "Time Key=" & keyT})
                            recOK = False
                        Else
                            ' The dictionaries are created on the first unit whose two series are
                            ' both found, so they stay Nothing and the sum check is skipped when
                            ' no unit qualifies.
                            If extraTimes Is Nothing Then
                                extraTimes = New Dictionary(Of String, Common.General.IDPANumeric)
                                extraLoads = New Dictionary(Of String, Common.General.IDPANumeric)
                            End If
                            ' Both dictionaries are keyed by unit ID, and CheckRange_Load_LoadSums
                            ' multiplies the two series stored under each ID hour by hour.
                            extraTimes.Add(unit, dpaLoadU)
                            extraLoads.Add(unit, dpaTimeU)
                        End If
                    End If
                End If
            Next
        End If
        If Not extraTimes Is Nothing Then
            ' When the sum check runs, its result replaces recOK as the function's result.
            recOK = CheckRange_Load_LoadSums(unitTimeBreezeRec, loadBreezeRec, dpaOpTime, _
                dpaLoad, dpaOtherUSPs, extraTimes, extraLoads, conflicts)
        End If

        Return recOK
    End Function

    ''' <summary>
    ''' Checks the hourly MATS load: operating hours must have a value, and non-operating hours
    ''' should not exceed 5 MW. Missing configuration is not an error; only a missing series returns
    ''' False.
    ''' </summary>
    Private Function CheckRange_MATSLoad(ByVal mp As MonitoringPlan, ByVal BreezeRecords As DataImport.BreezeHourlyConfigDictionary, ByVal unitTimeBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal dpaOpTime As Common.General.IDPANumeric, ByVal rawHourlyData As Common.General.DPADictionary, ByVal conflicts As ConflictCollection) As Boolean

        Dim key As String = Nothing, breezeRec As DataImport.BreezeHourlyConfigRecord = Nothing

        Dim recOK As Boolean = True

        'first check that we have all the required info

        key = DataImport.HourlyParameterFunctions.AssembleItemName(unitTimeBreezeRec.ORIS, unitTimeBreezeRec.UnitStackPipeID, DataImport.BreezeHourlyParameterEnum.Unit_MATSLoad, Nothing)
        breezeRec = BreezeRecords.ItemOrNothing(key)
        If breezeRec Is Nothing OrElse breezeRec.DataSourceType = DataImport.DataSourceTypeEnum.Constant OrElse breezeRec.Parameter = DataImport.BreezeHourlyParameterEnum.Unknown Then
            'Don't validate IF there is no BreezeHourly record (is OK), OR the data source is "MATS" (LME data) OR MATS Load is not being reported
            Return recOK
        End If

        Dim dpaMATSLoad As Common.General.IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(breezeRec.ItemName), Common.General.IDPANumeric)
        If dpaMATSLoad Is Nothing Then
            'the MATS Load timeseries
            'can't get values because DPA is missing
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
            "BCC-0444", "Can't check range of MATS Load data because DPA is missing.", _
            New String() {"Key=" & breezeRec.ItemName})
            recOK = False
            Return recOK
        End If
        ' Null-value conflicts point only at the MATS load item, while the offline high-value
        ' conflict also points at the op-time item.
        Dim isNonNullComboItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(breezeRec.ItemName, True)}  'name of item with load data
        Dim isNotZeroAndOpTimeComboItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(breezeRec.ItemName, True), New OneConflict.OneConflictItemName(unitTimeBreezeRec.ItemName, True)}  'name of item with time data and load data
        Dim MATSLoad As TermiteDecimal = New TermiteDecimal
        ' Offline values up to and including 5 pass; for example 6 in a zero op-time hour raises
        ' BCC-0446, while 5 does not.
        Const threshold As Decimal = 5

        ' The loop runs over the op-time series' length and reads the MATS load series at the same
        ' index.
        For valueIndex As Integer = 0 To dpaOpTime.Count - 1
            MATSLoad = dpaMATSLoad.GetValue_Decimal(valueIndex)
            ' A null op time counts as zero here, so such an hour goes to the offline branch.
            If dpaOpTime.GetValue_Decimal(valueIndex).ValueOrZero > 0 Then 'if it's online, make sure the data is NOT missing
                If MATSLoad.IsNull Then
                    conflicts.Add("BCC-0445", String.Format(cValueIsNull, breezeRec.UserFriendlyItemName), ConflictSeverity.Serious, dpaMATSLoad.TimestampForIndex(valueIndex), isNonNullComboItems)
                End If
            Else

                If MATSLoad.GetValueOrDefault() > threshold Then 'these would only be 0 or NULL
                    conflicts.Add("BCC-0446", String.Format(cDownWithHighValue, breezeRec.UserFriendlyItemName, MATSLoad.GetValueOrDefault().ToString(), "MW", unitTimeBreezeRec.UserFriendlyItemName), ConflictSeverity.OfflineWarning, dpaMATSLoad.TimestampForIndex(valueIndex), isNotZeroAndOpTimeComboItems)
                End If
            End If
        Next
        Return recOK
    End Function

    ''' <summary>
    ''' Walks the load series hour by hour. While operating, it adds a conflict for a null, zero,
    ''' negative or too-high load. While offline, it flags a negative or unusually high load, using
    ''' a limit derived from the plan's maximum load and its unit of measure.
    ''' </summary>
    Private Sub CheckRange_Load_Hours(ByVal unitTimeBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal loadBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal dpaUnitTime As Common.General.IDPANumeric, ByVal dpaLoad As Common.General.IDPANumeric, ByVal dpaUnitMaxLoad As Common.General.DPA(Of MonitoringLoadData), ByVal conflicts As ConflictCollection)
        Dim comboLoadItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(loadBreezeRec.ItemName, True), _
            New OneConflict.OneConflictItemName(unitTimeBreezeRec.ItemName, True)}
        Dim customComboItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(loadBreezeRec.ItemName, True)}

        ' The loop bound comes from the load series; the op-time and max-load series are read at
        ' the same index.
        Dim lastIndex As Integer = dpaLoad.Count - 1
        For i As Integer = 0 To lastIndex
            ' operating is True when the hour's op time is above zero, so this
            ' first branch handles operating hours. A null op time counts as zero.
            Dim operating As Boolean = (dpaUnitTime.GetValue_Decimal(i).ValueOrZero > 0)
            Dim load As TermiteDecimal = dpaLoad.GetValue_Decimal(i)
            ' An hour without plan load data leaves maxLoad Null and the unit text Nothing, which
            ' disables both the over-maximum check and the offline limit for that hour.
            Dim maxUnitLoad As MonitoringLoadData = dpaUnitMaxLoad.GetValue(i)
            Dim maxLoad As TermiteDecimal = TermiteDecimal.Null
            Dim maxLoadUOM As String = Nothing
            If Not maxUnitLoad Is Nothing Then
                maxLoad = maxUnitLoad.MaximumLoadValue_
                maxLoadUOM = UOMCodes.MaxLoadUOMCodeToString(maxUnitLoad.MaximumLoadUnitsOfMeasureCode)
            End If

            If operating Then
                If load.IsNull Then
                    conflicts.Add("BCC-0182", String.Format(cValueIsNull, loadBreezeRec.UserFriendlyItemName), ConflictSeverity.Serious, dpaLoad.TimestampForIndex(i), customComboItems)
                ElseIf load.Value = 0 Then
                    'is 0 QCed?
                    If i < lastIndex - 1 Then
                        Dim nextLoad As TermiteDecimal = dpaLoad.GetValue_Decimal(i + 1)
                        If Not nextLoad.IsNull AndAlso nextLoad.Value = 0 Then
                            conflicts.Add("BCC-0183", String.Format(cValueIsZero, loadBreezeRec.UserFriendlyItemName), ConflictSeverity.OnlineWarning, dpaLoad.TimestampForIndex(i), customComboItems)
                        End If
                    End If
                ElseIf load.Value < 0 Then
                    ' A negative load is reported against the range 0 to the plan maximum, shown
                    ' as 0 when the plan has no maximum.
                    conflicts.Add("BCC-0184", String.Format(cValueUnderRange, loadBreezeRec.UserFriendlyItemName, load.Value, 0, maxLoad.ValueOrZero, maxLoadUOM), ConflictSeverity.Serious, dpaLoad.TimestampForIndex(i), customComboItems)
                ElseIf maxLoad.HasValue AndAlso load.Value > maxLoad.Value Then
                    ' Reported only when the hour has a maximum; a load equal to the maximum
                    ' passes.
                    conflicts.Add("BCC-0185", String.Format(cLoadOverRange, loadBreezeRec.UserFriendlyItemName, load.Value, maxLoad.ValueOrZero, maxLoadUOM), ConflictSeverity.Serious, dpaLoad.TimestampForIndex(i), customComboItems)
                End If
            ElseIf Not (dpaUnitTime.GetValue_Decimal(i).IsNull OrElse load.IsNull) Then
                'offline

                If load.Value < 0 Then
                    ' Reached only for hours with a non-null op time of zero or less and a
                    ' non-null load; a negative offline load is a warning rather than serious.
                    conflicts.Add("BCC-0186", String.Format(cValueIsNegative, loadBreezeRec.UserFriendlyItemName, load.Value), ConflictSeverity.OfflineWarning, dpaLoad.TimestampForIndex(i), customComboItems)
                ElseIf load.Value > 0 Then
                    ' loadMax starts Null, so an hour without a usable plan maximum or unit code
                    ' ends up with a limit of zero below.
                    Dim loadMax As TermiteDecimal = TermiteDecimal.Null
                    If Not maxUnitLoad Is Nothing AndAlso maxUnitLoad.MaximumLoadUnitsOfMeasureCode <> MaximumLoadUnitsOfMeasureCodeType.novalue Then
                        'default ranges are 3% of capacity for max load code MW and 4 and 8 percent of capacity for max load codes of MMBTUPH and LBSPH
                        If maxUnitLoad.MaximumLoadUnitsOfMeasureCode = MaximumLoadUnitsOfMeasureCodeType.MW Then
                            ' MW limit is 3 percent of the maximum load, truncated to a whole
                            ' number and raised to at least 1; for example 500 MW gives 15, and 20
                            ' MW gives 0.6, truncated to 0, then 1.
                            loadMax = CInt(Fix(maxLoad.Value * 0.03))
                            If loadMax < 1 Then
                                loadMax = 1
                            End If
                        ElseIf maxUnitLoad.MaximumLoadUnitsOfMeasureCode = MaximumLoadUnitsOfMeasureCodeType.MMBTUHR Then
                            ' MMBTUHR limit is 4 percent of the maximum, which CInt rounds to the
                            ' nearest whole number with ties to even; for example 1000 gives 40,
                            ' and 30 gives 1.2, rounded to 1.
                            loadMax = CInt(maxLoad.Value * 0.04)
                        ElseIf maxUnitLoad.MaximumLoadUnitsOfMeasureCode = MaximumLoadUnitsOfMeasureCodeType.KLBHR Then
                            ' KLBHR limit is 8 percent of the maximum, rounded the same way; for
                            ' example 250 gives 20.
                            loadMax = CInt(maxLoad.Value * 0.08)
                        End If
                    End If

                    ' A zero limit raises an information message for the hour instead of a
                    ' conflict. That happens for a missing maximum, a missing or other unit code,
                    ' or a small MMBTUHR or KLBHR maximum that rounds to zero.
                    If loadMax.ValueOrZero <= 0 Then
                        Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Information, _
                         "BCC-0187", "Can't check offline unit load value because no max unit load is defined in the monitoring plan.", _
                         New String() {"Key=" & loadBreezeRec.ItemName, "TStamp=" & dpaLoad.TimestampForIndex(i)})
                    ElseIf load.Value > loadMax Then
                        ' Only strictly greater loads are flagged, and the conflict points at both
                        ' the load and op-time items.
                        conflicts.Add("BCC-0188", String.Format(cDownWithHighValue, loadBreezeRec.UserFriendlyItemName, load.ToString, maxLoadUOM, unitTimeBreezeRec.UserFriendlyItemName), ConflictSeverity.OfflineWarning, dpaLoad.TimestampForIndex(i), comboLoadItems)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each operating hour, sums op time times load across the units tied to the common stack
    ''' or pipe in that hour and rounds the sum to a whole number. It warns when the sum differs
    ''' from the reported load by more than 0.5 percent. Returns False if any hour lists a unit with
    ''' no stored series.
    ''' </summary>
    Private Function CheckRange_Load_LoadSums(ByVal timeBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal loadBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal dpaOpTime As Common.General.IDPANumeric, ByVal dpaLoad As Common.General.IDPANumeric, ByVal dpaOtherUSPs As Common.General.DPA(Of List(Of String)), ByVal extraTimes As Dictionary(Of String, Common.General.IDPANumeric), ByVal extraLoads As Dictionary(Of String, Common.General.IDPANumeric), ByVal conflicts As ConflictCollection) As Boolean
        CheckRange_Load_LoadSums = True
        Dim customComboItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(loadBreezeRec.ItemName, True)}
        For i As Integer = 0 To dpaOpTime.Count - 1
            ' Hours with a null or non-positive op time are skipped.
            If dpaOpTime.GetValue_Decimal(i).GetValueOrDefault() > 0 Then  'only need to check the sum of load*hours if the unit is on-line
                Dim load As TermiteDecimal = dpaLoad.GetValue_Decimal(i)
                Dim sumOfLoadTimesHours As New TermiteDecimal(0)
                ' The unit list is the plan's list for this very hour, so a unit joining or
                ' leaving the stack/pipe within the quarter changes which products are summed.
                Dim otherUnits As List(Of String) = dpaOtherUSPs.GetValue(i)
                For Each unit As String In otherUnits
                    If extraTimes.ContainsKey(unit) AndAlso extraLoads.ContainsKey(unit) Then
                        ' cCalculatedHourlyLoad  should be the sum of the cUnitLoadHours for each common unit normalized to the cUnitLoadHours of the common unit
                        ' to avoid rounding error when preforming data corrections we will use the TotalLoad(Operating Time * Load) in place of 
                        ' the LoadHours(Operating Time)
                        sumOfLoadTimesHours.Value += extraTimes(unit).GetValue_Decimal(i).GetValueOrDefault() * extraLoads(unit).GetValue_Decimal(i).GetValueOrDefault()
                    Else
                        ' A unit without stored series discards the hour's partial sum by
                        ' replacing it with a fresh TermiteDecimal and makes the function report
                        ' False; the HasValue test below decides whether the hour is still
                        ' compared.
                        sumOfLoadTimesHours = New TermiteDecimal
                        CheckRange_Load_LoadSums = False
                        Exit For
                    End If
                Next
                If sumOfLoadTimesHours.HasValue Then
                    ' Rounding happens before the comparison, so a sum of 100.4 against a reported
                    ' load of 100 becomes 100 and passes.
                    sumOfLoadTimesHours.Value = Math.Round(sumOfLoadTimesHours.Value, 0)
                    Dim percentDifference As Decimal = 0
                    ' A zero or null reported load against a nonzero sum counts as a 100 percent
                    ' difference; zero against zero stays 0 and passes.
                    If load.GetValueOrDefault() = 0 AndAlso sumOfLoadTimesHours.GetValueOrDefault() <> 0 Then
                        percentDifference = 1 '100%
                    ElseIf load.GetValueOrDefault() <> 0 Then
                        ' Relative difference from the reported load: a sum of 101 against 100
                        ' gives 0.01, above the 0.005 tolerance, so BCC-0238 is added; 100 against
                        ' 100 gives 0.
                        percentDifference = (sumOfLoadTimesHours.GetValueOrDefault() / load.GetValueOrDefault()) - 1
                    End If
                    If Math.Abs(percentDifference) > 0.005 Then
                        conflicts.Add("BCC-0238", _
                            String.Format(cRecalculation, loadBreezeRec.UserFriendlyItemName, sumOfLoadTimesHours.GetValueOrDefault(), load.GetValueOrDefault()), _
                            ConflictSeverity.OnlineWarning, dpaLoad.TimestampForIndex(i), customComboItems)
                    End If
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Checks the hourly heat input rate through RangeCheck.CheckValue, with per-hour bounds of 0.1
    ''' and the unit's maximum hourly heat input capacity, then applies the offline check. Returns
    ''' True when there is no heat input record and False when the series is missing or the capacity
    ''' lookup fails.
    ''' </summary>
    Private Function CheckRange_HIRate(ByVal mp As MonitoringPlan, ByVal breezeRecords As DataImport.BreezeHourlyConfigDictionary, ByVal unitTimeBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal usp As IUnitStackPipe, ByVal rawHourlyData As Common.General.DPADictionary, ByVal dpaUnitTime As Common.General.IDPANumeric, ByVal unitOpDuringQuarter As Boolean, ByVal conflicts As ConflictCollection) As Boolean
        Dim recOK As Boolean = True
        Dim key As String = DataImport.HourlyParameterFunctions.AssembleItemName(unitTimeBreezeRec.ORIS, unitTimeBreezeRec.UnitStackPipeID, DataImport.BreezeHourlyParameterEnum.Unit_HIRate, Nothing)
        Dim hirateBreezeRec As DataImport.BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(key)

        'first check that we have all the required info
        If hirateBreezeRec Is Nothing Then
            'if missing, we shouldn't validate
            Return True
        End If

        Dim dpaHIRate As Common.General.IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(hirateBreezeRec.ItemName), Common.General.IDPANumeric)
        If dpaHIRate Is Nothing Then
            'can't get values because DPA is missing
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
             "BCC-0189", "Can't check range of hourly unit heat input data because DPA is missing.", _
             New String() {"Key=" & hirateBreezeRec.ItemName})
            recOK = False
            Return False
        End If

        'get the min Acceptible HI rate which is: minAcceptable * unitOpTime
        'get the max Acceptible HI rate which is the unit's capacity
        Dim dpaMinHIRate As New Common.General.DPANumeric(Of Common.General.TermiteDecimal)("[BCC-0190]", dpaUnitTime.BeginDate, dpaUnitTime.Count, dpaUnitTime.Interval, Nothing)
        Const cMinAcceptableHIRate As Decimal = 0.1D
        ' Every hour gets the same minimum of 0.1.
        dpaMinHIRate.SetAllValues(cMinAcceptableHIRate, False)
        Dim dpaMaxHIRate As New Common.General.DPANumeric(Of Common.General.TermiteDecimal)("[BCC-0191]", dpaUnitTime.BeginDate, dpaUnitTime.Count, dpaUnitTime.Interval, Nothing)
        ' A failed capacity lookup lowers recOK, but the range check still runs with every maximum
        ' left Null.
        recOK = recOK And GetMaxExpectedHIRate(mp, hirateBreezeRec, dpaMaxHIRate)

        Dim dpaUnits As New Common.General.DPA(Of String)("[BCC-0192]", dpaUnitTime.BeginDate, dpaUnitTime.Count, dpaUnitTime.Interval)
        ' The unit text shown in messages is the same for every hour.
        dpaUnits.SetAllValues("mmbtu/hr", False)

        Dim comboItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(hirateBreezeRec.ItemName, True)}
        RangeCheck.CheckValue(hirateBreezeRec, dpaHIRate, dpaUnitTime, comboItems, dpaMinHIRate, dpaMaxHIRate, dpaUnits, conflicts, "BCC-0193", True, False, False)
        ' The offline check reuses the capacity series, so hours without capacity data get a limit
        ' of zero and are not checked offline.
        CheckRange_UnitHIRateOffline(unitTimeBreezeRec, hirateBreezeRec, dpaUnitTime, dpaHIRate, dpaMaxHIRate, dpaUnits, conflicts)

        Return recOK
    End Function

    ''' <summary>
    ''' Fills the maximum series with each hour's MaximumHourlyHeatInputCapacity_ from the plan's
    ''' capacity data for the quarter of the series' begin date. All values are cleared to Null
    ''' first, so hours without capacity data keep no maximum. Returns False only when no unit is
    ''' found for the ID.
    ''' </summary>
    Private Function GetMaxExpectedHIRate(ByVal mp As MonitoringPlan, ByVal hirateBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal dpaMaxHIRate As Common.General.IDPANumeric) As Boolean
        dpaMaxHIRate.SetAllValues(TermiteDecimal.Null, False)

        ' When the plan finds no unit for the record's ID, BCC-0194 is raised and every maximum
        ' stays Null.
        Dim usp As UnitData = mp.FindUnit_(hirateBreezeRec.UnitStackPipeID)
        If usp Is Nothing Then
            'can't get unit heat input capacity because UStack/Pipe ID isn't defined as a unit ...
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
             "BCC-0194", String.Format("Can't get unit heat input capacity because '{0}' is not a unit.", hirateBreezeRec.UnitStackPipeID), _
             New String() {"Key=" & hirateBreezeRec.ItemName})
            Return False
        End If

        Dim dpaCapacity As Common.General.DPA(Of UnitCapacityData) = usp.GetUnitCapacityDPAForQuarter_(dpaMaxHIRate.BeginDate)
        ' The loop follows the capacity series' length and writes the same index of the maximum
        ' series, so both are read as covering the same hours.
        For i As Integer = 0 To dpaCapacity.Count - 1
            Dim data As UnitCapacityData = dpaCapacity.GetValue(i)
            If Not data Is Nothing Then
                dpaMaxHIRate.SetValue(i, CType(data.MaximumHourlyHeatInputCapacity_, TermiteDecimal))
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Warns for an hour with an op time of exactly zero whose heat input rate has a monitor code
    ''' counted as down and a value above 8 percent of the hour's capacity.
    ''' </summary>
    Private Sub CheckRange_UnitHIRateOffline(ByVal unitTimeBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal hirateBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal dpaUnitTime As Common.General.IDPANumeric, ByVal dpaHIRate As Common.General.IDPANumeric, ByVal dpaMaxHIRate As Common.General.IDPANumeric, ByVal dpaUOM As Common.General.DPA(Of String), ByVal conflicts As ConflictCollection)
        Dim comboItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(hirateBreezeRec.ItemName, True), _
            New OneConflict.OneConflictItemName(unitTimeBreezeRec.ItemName, True)}

        For i As Integer = 0 To dpaHIRate.Count - 1
            Dim opTime As TermiteDecimal = dpaUnitTime.GetValue_Decimal(i)
            ' A null op time is skipped here, whereas the load checks treat it as zero for their
            ' operating test.
            If Not opTime.IsNull AndAlso opTime.Value = 0 Then
                'while the unit is down, the heat input rate should not be greater than 8% of capacity
                Dim hiRate As TermiteDecimalMC = dpaHIRate.GetVMC_DecimalMC(i)
                ' Only values whose monitor code IsMonitorCodeDown accepts are compared; other
                ' codes pass regardless of size.
                If Common.General.MCFunctions.IsMonitorCodeDown(hiRate.MC) Then
                    ' For example a capacity of 500 gives a limit of 40, so a rate of 45 raises
                    ' BCC-0195; a missing capacity gives 0 and the hour is skipped.
                    Dim maxCapacity As Decimal = dpaMaxHIRate.GetValue_Decimal(i).ValueOrZero * 0.08D
                    If Not hiRate.IsNullOrZero AndAlso maxCapacity > 0 AndAlso hiRate.Value > maxCapacity Then
                        conflicts.Add("BCC-0195", String.Format(cDownWithHighValue, hirateBreezeRec.UserFriendlyItemName, hiRate.ToString, dpaUOM.GetValue(i), unitTimeBreezeRec.UserFriendlyItemName), ConflictSeverity.OfflineWarning, dpaHIRate.TimestampForIndex(i), comboItems)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Checks the hourly heat input formula ID. A value caught by the true branch of IsStringNZS is
    ''' reported only in operating hours. Any other ID must exist on the anchor's unit/stack/pipe in
    ''' the plan, have parameter code HI and be active for the hour. Severity is serious in
    ''' operating hours and an offline warning otherwise.
    ''' </summary>
    Private Function CheckRange_HIRateFormulaID(ByVal mp As MonitoringPlan, ByVal breezeRecords As DataImport.BreezeHourlyConfigDictionary, ByVal unitTimeBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal usp As IUnitStackPipe, ByVal rawHourlyData As Common.General.DPADictionary, ByVal dpaUnitTime As Common.General.IDPANumeric, ByVal unitOpDuringQuarter As Boolean, ByVal conflicts As ConflictCollection) As Boolean
        Dim recOK As Boolean = True
        Dim key As String = DataImport.HourlyParameterFunctions.AssembleItemName(unitTimeBreezeRec.ORIS, unitTimeBreezeRec.UnitStackPipeID, DataImport.BreezeHourlyParameterEnum.Unit_HIRateFormulaID, Nothing)
        Dim formulaIDBreezeRec As DataImport.BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(key)

        'first check that we have all the required info
        If formulaIDBreezeRec Is Nothing Then
            'if missing, we shouldn't validate
            Return True
        End If

        Dim dpaFormulaIDs As Common.General.DPA(Of String) = TryCast(rawHourlyData.ItemOrNothing(formulaIDBreezeRec.ItemName), Common.General.DPA(Of String))
        If dpaFormulaIDs Is Nothing Then
            'can't get values because DPA is missing
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
             "BCC-0196", "Can't check unit heat input formula IDs because DPA is missing.", _
             New String() {"Key=" & formulaIDBreezeRec.ItemName})
            recOK = False
            Return False
        End If

        Dim comboItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(formulaIDBreezeRec.ItemName, True)}
        ' lastIndex only acts as a flag here: it becomes 0 when every ID in the series is the
        ' same, and the loop still visits every hour.
        Dim lastIndex As Integer = dpaUnitTime.Count - 1
        If dpaFormulaIDs.AreAllValuesTheSame Then
            lastIndex = 0
        End If
        For i As Integer = 0 To dpaFormulaIDs.Count - 1
            Dim operating As Boolean = (dpaUnitTime.GetValue_Decimal(i).ValueOrZero > 0)
            Dim formulaID As String = dpaFormulaIDs.GetValue(i)
            Dim cDefTStamp As DateTime = dpaUnitTime.TimestampForIndex(i)
            Dim cUseTStamp As DateTime = cDefTStamp
            ' For a uniform series, conflicts carry DateTime.MinValue instead of the hour's
            ' timestamp.
            If lastIndex = 0 Then cUseTStamp = DateTime.MinValue

            ' A value for which IsStringNZS is True is treated as Null and matters only in
            ' operating hours.
            If StringRoutines.IsStringNZS(formulaID) Then
                If operating Then
                    conflicts.Add("BCC-0197", String.Format(cValueIsNull, formulaIDBreezeRec.UserFriendlyItemName), _
                     ConflictSeverity.Serious, cUseTStamp, comboItems)
                End If
            Else
                Dim cConflictSeverity As ConflictSeverity = ConflictSeverity.OfflineWarning
                If operating Then
                    cConflictSeverity = ConflictSeverity.Serious
                End If

                ' Formulas are looked up on the unit/stack/pipe record Run found for the anchor.
                Dim ff As MonitoringFormulaData = usp.FindFormula_(formulaID)
                If ff Is Nothing Then
                    conflicts.Add("BCC-0198", String.Format(cNotDefinedInMP, formulaIDBreezeRec.UserFriendlyItemName, formulaID), _
                     cConflictSeverity, cUseTStamp, comboItems)
                ElseIf ff.ParameterCode <> FormulaParameterCodeType.HI Then
                    conflicts.Add("BCC-0199", String.Format(cNotHIFormula, formulaID), _
                     cConflictSeverity, cUseTStamp, comboItems)
                    'check for being active within a quarter ONLY if the time range is within a quarter (either every-hour or quarterly)
                ElseIf (lastIndex = 0 AndAlso (ff.BeginDateHour_ > dpaUnitTime.BeginDate OrElse ff.EndDateHour_ < dpaUnitTime.EndDate)) OrElse (cDefTStamp < ff.BeginDateHour_ OrElse cDefTStamp > ff.EndDateHour_) Then
                    ' For a uniform series, the formula must cover the whole series from its begin
                    ' to its end date. In every case the hour's own timestamp must lie within the
                    ' formula's begin and end hours, bounds included.
                    conflicts.Add("BCC-0200", String.Format(cFormulaNotActive, formulaID), _
                     cConflictSeverity, cUseTStamp, comboItems)
                End If
            End If
        Next
        Return recOK
    End Function

    ''' <summary>
    ''' Checks the hourly load bin against the fixed range 1 to 10 and flags a bin above 1 in an
    ''' hour that is not operating. Returns False only when the series is missing.
    ''' </summary>
    Private Function CheckRange_Bin(ByVal mp As MonitoringPlan, ByVal breezeRecords As DataImport.BreezeHourlyConfigDictionary, ByVal unitTimeBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal usp As IUnitStackPipe, ByVal rawHourlyData As Common.General.DPADictionary, ByVal dpaUnitTime As Common.General.IDPANumeric, ByVal conflicts As ConflictCollection) As Boolean
        Dim recOK As Boolean = True
        Dim key As String = DataImport.HourlyParameterFunctions.AssembleItemName(unitTimeBreezeRec.ORIS, unitTimeBreezeRec.UnitStackPipeID, DataImport.BreezeHourlyParameterEnum.Unit_Bin, Nothing)
        Dim binBreezeRec As DataImport.BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(key)

        'first check that we have all the required info
        If binBreezeRec Is Nothing Then
            'if missing, we shouldn't validate
            Return True
        End If

        ' CType rather than TryCast: an item of another type raises an InvalidCastException here
        ' instead of reaching the Nothing test, while an absent item does reach it.
        Dim dpaBins As Common.General.IDPANumeric = CType(rawHourlyData.ItemOrNothing(binBreezeRec.ItemName), Common.General.IDPANumeric)
        If dpaBins Is Nothing Then
            'can't get values because DPA is missing
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
             "BCC-0201", "Can't check range of hourly unit load bin data because DPA is missing.", _
             New String() {"Key=" & binBreezeRec.ItemName})
            recOK = False
            Return False
        End If

        Dim comboItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(binBreezeRec.ItemName, True)}
        Dim minAcceptable As Integer = 1
        Dim maxAcceptable As Integer = 10 'magic number!
        For i As Integer = 0 To dpaBins.Count - 1
            Dim bin As TermiteDecimal = dpaBins.GetValue_Decimal(i)
            Dim operating As Boolean = (dpaUnitTime.GetValue_Decimal(i).ValueOrZero > 0)
            ' A null bin is a serious conflict only while operating; offline it passes.
            If bin.IsNull Then
                If operating Then
                    conflicts.Add("BCC-0202", String.Format(cValueIsNull, binBreezeRec.UserFriendlyItemName), _
                     ConflictSeverity.Serious, dpaBins.TimestampForIndex(i), comboItems)
                End If
            ElseIf bin.Value < minAcceptable OrElse bin.Value > maxAcceptable Then
                ' Out-of-range bins are reported in any hour, as serious while operating; for
                ' example 0 or 11 fails, while 1 and 10 pass.
                Dim cs As ConflictSeverity = ConflictSeverity.OfflineWarning
                If operating Then
                    cs = ConflictSeverity.Serious
                End If
                conflicts.Add("BCC-0203", String.Format(cBinOutsideRange, binBreezeRec.UserFriendlyItemName, bin.Value, minAcceptable, maxAcceptable), _
                 cs, dpaBins.TimestampForIndex(i), comboItems)
            ElseIf bin.Value > 1 AndAlso Not operating Then
                ' Non-operating hours must be in bin 1; for example bin 3 with a zero or null op
                ' time raises BCC-0204.
                conflicts.Add("BCC-0204", String.Format(cBinNotOffline, binBreezeRec.UserFriendlyItemName, bin.Value), _
                 ConflictSeverity.OfflineWarning, dpaBins.TimestampForIndex(i), comboItems)
            End If
        Next

        Return recOK
    End Function

    ''' <summary>
    ''' Checks that each hourly fuel code parses as HourlyFuelFlowFuelCodeType. Constant-sourced
    ''' records are skipped, and the function returns False only when the series is missing.
    ''' </summary>
    Private Function CheckRange_FuelType(ByVal mp As MonitoringPlan, ByVal breezeRecords As DataImport.BreezeHourlyConfigDictionary, ByVal unitTimeBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal usp As IUnitStackPipe, ByVal rawHourlyData As Common.General.DPADictionary, ByVal dpaUnitTime As Common.General.IDPANumeric, ByVal conflicts As ConflictCollection) As Boolean
        Dim recOK As Boolean = True
        Dim key As String = DataImport.HourlyParameterFunctions.AssembleItemName(unitTimeBreezeRec.ORIS, unitTimeBreezeRec.UnitStackPipeID, DataImport.BreezeHourlyParameterEnum.Unit_Fuel, Nothing)
        Dim fuelTypeBreezeRec As DataImport.BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(key)

        'first check that we have all the required info

        If fuelTypeBreezeRec Is Nothing Then
            'if missing, we shouldn't validate
            Return True
        ElseIf fuelTypeBreezeRec.DataSourceType = DataImport.DataSourceTypeEnum.Constant Then
            Return True
        End If

        Dim dpaFuelType As Common.General.DPA(Of String) = TryCast(rawHourlyData.ItemOrNothing(fuelTypeBreezeRec.ItemName), Common.General.DPA(Of String))
        If dpaFuelType Is Nothing Then
            'can't get values because DPA is missing
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
             "BCC-0205", "Can't check hourly unit fuel code because DPA is missing.", _
             New String() {"Key=" & fuelTypeBreezeRec.ItemName})
            recOK = False
            Return False
        End If

        Dim comboItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(fuelTypeBreezeRec.ItemName, True)}
        ' When every code in the series is the same, only the first hour is checked and its
        ' conflicts carry DateTime.MinValue.
        Dim lastIndex As Integer = dpaUnitTime.Count - 1
        If dpaFuelType.AreAllValuesTheSame Then
            lastIndex = 0
        End If
        For i As Integer = 0 To lastIndex
            Dim fuelCode As String = dpaFuelType.GetValue(i)
            ' For a uniform series, operating reflects only the first hour, so the severity
            ' follows that hour alone.
            Dim operating As Boolean = (dpaUnitTime.GetValue_Decimal(i).ValueOrZero > 0)
            Dim cUseTStamp As DateTime = dpaUnitTime.TimestampForIndex(i)
            If lastIndex = 0 Then cUseTStamp = DateTime.MinValue

            ' A code for which IsStringNZS is True counts as Null and is a serious conflict only
            ' while operating.
            If StringRoutines.IsStringNZS(fuelCode) Then
                If operating Then
                    conflicts.Add("BCC-0206", String.Format(cValueIsNull, fuelTypeBreezeRec.UserFriendlyItemName), _
                     ConflictSeverity.Serious, cUseTStamp, comboItems)
                End If
            Else
                Dim fc As XmlEmissions.HourlyFuelFlowFuelCodeType
                Try
                    ' Enum.Parse here is case-sensitive and also accepts a string of digits, so a
                    ' number parses without error; any exception from the parse becomes BCC-0207.
                    fc = CType(System.Enum.Parse(GetType(XmlEmissions.HourlyFuelFlowFuelCodeType), fuelCode), XmlEmissions.HourlyFuelFlowFuelCodeType)
                Catch ex As Exception
                    Dim cs As ConflictSeverity = ConflictSeverity.OfflineWarning
                    If operating Then
                        cs = ConflictSeverity.Serious
                    End If
                    conflicts.Add("BCC-0207", String.Format(cInvalidFuelCode, fuelTypeBreezeRec.UserFriendlyItemName, fuelCode), _
                     cs, cUseTStamp, comboItems)
                End Try
            End If
        Next
        Return recOK
    End Function

    ''' <summary>
    ''' Looks up one bypass parameter for the anchor and passes its series to
    ''' RangeCheck.CheckBooleanValue with the given location code. Absent configuration passes; a
    ''' missing series raises BCC-0209 and returns False.
    ''' </summary>
    Private Function CheckRange_Bypass(ByVal bypassParam As DataImport.BreezeHourlyParameterEnum, ByVal mp As MonitoringPlan, ByVal breezeRecords As DataImport.BreezeHourlyConfigDictionary, ByVal unitTimeBreezeRec As DataImport.BreezeHourlyConfigRecord, ByVal rawHourlyData As Common.General.DPADictionary, ByVal dpaUnitTime As Common.General.IDPANumeric, ByVal conflicts As ConflictCollection, ByVal secondSourceCodeLocation As String) As Boolean
        Dim recOK As Boolean = True
        Dim key As String = DataImport.HourlyParameterFunctions.AssembleItemName(unitTimeBreezeRec.ORIS, unitTimeBreezeRec.UnitStackPipeID, bypassParam, Nothing)
        Dim bypassBreezeRec As DataImport.BreezeHourlyConfigRecord = breezeRecords.ItemOrNothing(key)

        'first check that we have all the required info
        If bypassBreezeRec Is Nothing Then
            'if missing, we shouldn't validate
            Return True
        End If

        Dim dpaBypass As Common.General.IDPANumeric = TryCast(rawHourlyData.ItemOrNothing(bypassBreezeRec.ItemName), Common.General.IDPANumeric)
        If dpaBypass Is Nothing Then
            'can't get values because DPA is missing
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, _
             "BCC-0209", String.Format("Can't check hourly '{0}' values because DPA is missing.", bypassBreezeRec.UserFriendlyItemName), _
             New String() {"Key=" & bypassBreezeRec.ItemName})
            recOK = False
            Return False
        End If

        Dim customComboItems() As OneConflict.OneConflictItemName = {New OneConflict.OneConflictItemName(bypassBreezeRec.ItemName, True)}
        recOK = recOK And RangeCheck.CheckBooleanValue(bypassBreezeRec, dpaBypass, dpaUnitTime, customComboItems, conflicts, secondSourceCodeLocation)

        Return recOK
    End Function
End Module
