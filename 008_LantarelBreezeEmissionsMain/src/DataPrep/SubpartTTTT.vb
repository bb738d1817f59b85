' Computes Subpart TTTT CO2 compliance data for each unit/stack that has a TTTT limit
' configuration record, through a chain of shared steps over one quarter. Hourly prep turns the op
' time, load and CO2 mass rate arrays into per-hour CO2 kg and MWh arrays and adds them to the
' report's hourly dictionary. Monthly prep reads those arrays back and totals op hours, valid
' hours, CO2 kg and MWh into per-month records. History loading pulls earlier quarters' monthly
' records until twelve op months or the compliance start quarter is covered. The 12-op-month step
' then walks back through the monthly dictionary to average CO2 per MWh and flag violations in one
' summary record per unit. The Q4 step finds that summary record in the emissions data and
' attaches annual energy values, so it must follow the 12-op-month step, just as monthly prep must
' follow hourly prep.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.General

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
    Public Class SubpartTTTT
        ''' <summary>
        ''' Private so that the class, which holds only shared members, cannot be instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "Constants"
        Private Const cFailDesc = "Can't calculate Subpart TTTT data. "

        ''' <summary>
        ''' Used when the unit operated this quarter but fewer than twelve op months have been found
        ''' since its compliance start date, which fills {0}.
        ''' </summary>
        Private Const cNoCompliancePeriodComment_Initial As String = "No compliance period has ended since the source became subject to Subpart TTTT on {0:yyyy/MM/dd}."
        ''' <summary>
        ''' Used when no month checked this quarter had any op hours.
        ''' </summary>
        Private Const cNoCompliancePeriodComment_NoOpTime As String = "No compliance period ended this quarter. The source did not operate this quarter."

        Private Const cViolationOfCO2StandardComment_NoneFound As String = "No violation found for CO2 limit."
        Private Const cViolationOfCO2StandardComment_Error As String = "(Error: unrecognized limit)"
        ''' <summary>
        ''' {0} is the rate after rounding to the nearest 10 and {1} is the limit from
        ''' Determine12OpMonthLimit.
        ''' </summary>
        Private Const cViolationOfCO2StandardComment_OverLimit As String = "CO2 rate {0} exceeds limit {1}"
        ''' <summary>
        ''' {0} is cMinPctValidHours; this text is appended after any CO2 comment rather than
        ''' replacing it.
        ''' </summary>
        Private Const cViolationOfCO2StandardComment_TooManyInvalidHours As String = "Source does not have minimum {0} percent valid hours."

        ''' <summary>
        ''' Compared against the valid-hour percent after that percent is rounded to a whole number,
        ''' so 94.6 counts as 95 and passes.
        ''' </summary>
        Private Const cMinPctValidHours As Decimal = 95
#End Region

#Region "Determine whether any units have Subpart TTTT configured"
        ''' <summary>
        ''' Sets isSubpartTTTTConfigured when at least one unit/stack has a TTTT limit record and a
        ''' start date no later than the quarter's last date-time. Returns False only for a bad
        ''' configuration, and in that case also forces the flag back to False even if earlier units
        ''' had matched.
        ''' </summary>
        Public Shared Function DetermineWhetherSubpartTTTTIsConfigured( _
            ByVal mp As MonitoringPlan, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal firstDateInQuarter As Date, _
            ByRef isSubpartTTTTConfigured As Boolean _
            ) As Boolean
            isSubpartTTTTConfigured = False
            Const funcName As String = "SubpartTTTT.DetermineWhetherSubpartTTTTIsConfigured"

            Dim okay As Boolean = True

            Dim hourlyConfigRecord As BreezeHourlyConfigRecord = Nothing

            Dim configKey As String

            ' A unit without a limit record is not an error; it leaves configuredForTTTT False and
            ' adds nothing to the flag.
            For Each usp In mp.UnitsStacksPipes_
                Dim configuredForTTTT As Boolean = True

                ' The item name combines the ORIS code, the unit ID and the parameter, and every
                ' per-unit dispatcher below builds its key the same way.
                configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTLimit, Nothing)
                If Not breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                    configuredForTTTT = False
                End If
                If configuredForTTTT Then
                    ' Only the CTOUT constant is accepted; any other value stops the whole scan
                    ' with an error.
                    If hourlyConfigRecord.DataSourceConstant <> DataSourceConstantEnum.CTOUT Then
                        ' Normally, the _TTTT boolean hourly parameter will be 1.0  -- and nothing else is acceptable
                        ' If the hourlyConfigRecord.DataSourceConstant is anything BUT Conf_TTTT, then something VERY STRANGE has happened
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1118", String.Format("Subpart TTTT limit '{0}' is not recognized.", hourlyConfigRecord.DataSourceConstant.ToString))
                        isSubpartTTTTConfigured = False
                        Return False
                    End If

                    ' Load _TTTT_Date record
                    configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTStart, Nothing)
                    ' A limit record without a matching start-date record is treated as a
                    ' configuration error, not as "not configured".
                    If Not breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1119", "Subpart TTTT start date not specified.", "Key=" & configKey)
                        isSubpartTTTTConfigured = False
                        Return False
                    End If

                    ' A start date after the quarter's end means the unit is not subject yet; e.g.
                    ' a start of 2021-04-01 with a quarter ending 2021-03-31 leaves the unit out.
                    If hourlyConfigRecord.DataSourceDate <= CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter) Then
                        configuredForTTTT = True
                    Else
                        configuredForTTTT = False
                    End If
                End If

                ' OR-accumulates across units, so a single subject unit is enough to set the flag.
                isSubpartTTTTConfigured = isSubpartTTTTConfigured Or configuredForTTTT
            Next

            ' okay is never cleared in the loop; the error paths return False directly.
            Return okay
        End Function
#End Region

#Region "Calculate hourly data (MW-hr and CO2 Kg) (for Subpart TTTT)"
        ''' <summary>
        ''' Runs step 1 for each unit/stack with a TTTT limit record. The per-unit call is the right
        ''' operand of And, which VB always evaluates, so a failed unit does not stop later units,
        ''' but any failure makes the overall result False.
        ''' </summary>
        Public Shared Function PrepareHourlyData( _
            ByVal mp As MonitoringPlan, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal firstDateInQuarter As Date, _
            ByVal reportHourlyData As DPADictionary _
            ) As Boolean
            Const funcName As String = "SubpartTTTT.PrepareHourlyData"

            Dim okay As Boolean = True

            Dim hourlyConfigRecord As BreezeHourlyConfigRecord = Nothing

            Dim configKey As String
            For Each usp In mp.UnitsStacksPipes_
                configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTLimit, Nothing)
                If breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                    okay = okay And PrepareHourlyData_OneUSP(mp, usp, breezeHourlyConfigRecords, firstDateInQuarter, reportHourlyData)
                End If
            Next

            Return okay
        End Function

        ''' <summary>
        ''' Creates the hourly CO2 kg and MWh arrays for one unit and adds them to reportHourlyData,
        ''' where PrepareMonthlyData_OneUSP later finds them by key.
        ''' </summary>
        Private Shared Function PrepareHourlyData_OneUSP( _
            ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal firstDateInQuarter As Date, _
            ByVal reportHourlyData As DPADictionary _
            ) As Boolean

            Const funcName As String = "SubpartTTTT-PrepareHourlyData_OneUSP"
            ' The step number makes Setup apply the step 1 checks on the CO2 rate and output
            ' arrays.
            Dim stepNumber = KDStepTTTT.Step1_HourlyDataPrep

            Dim okay As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            ' Setup dpas and keys, load dpas as needed
            Dim tttt As New ReportKeysAndDPAs
            ' Setup fails if op time is missing, if the CO2 rate array is missing, or if the
            ' output arrays already exist, so this step can add its arrays only once per report
            ' dictionary.
            okay = okay And tttt.Setup(breezeHourlyConfigRecords, mp, usp, firstDateInQuarter, reportHourlyData, stepNumber)
            If Not okay Then Return False

            If Not tttt.dpaUnitTime.IsAnyValueNonZero Then
                ' There are no op-hours this quarter. 
                ' The missing-data-substitution procedure does not substitute into unit/stack op time during missing hours in non-op time.
                ' Therefore, the unit operating time array contains either EPA_NULL values, or zeroes.
                ' In Step 1, we use non-zero unit/stack op time to drive the calculation -- zero-value op time means “unit/stack did not operate this hour”
                ' Therefore, if there are no op-hours this quarter, we have no data to prepare. --> exit.
                Return okay
            End If

            ' The new arrays begin at the op-time array's begin date, so index i means the same
            ' hour in every array.
            tttt.InitDPAs()

            ' Only hours with op time above zero are written; non-op hours are not set here.
            For i As Integer = 0 To tttt.dpaUnitTime.Count - 1
                If tttt.IsOpHour(i) Then
                    Dim hourStartTime As Date = tttt.dpaUnitTime.TimestampForIndex(i)

                    Dim co2MassRateTonPerHr As TermiteDecimal = tttt.dpaTTTTCO2MassRateTonPerHr.GetValue_Decimal(i)
                    Dim unitTime As TermiteDecimal = tttt.dpaUnitTime.GetValue_Decimal(i)
                    Dim tttt_CO2MassKg As TermiteDecimal

                    If co2MassRateTonPerHr.HasValue Then
                        ' Mass is the hourly rate times the fixed factor 909.1 times the hour's op
                        ' time; e.g. a rate of 2.0 with op time 0.5 gives 2.0 × 909.1 × 0.5 =
                        ' 909.1.
                        tttt_CO2MassKg = co2MassRateTonPerHr.GetValueOrDefault * 909.1D * unitTime.Value
                    Else
                        ' CO2 Data is missing
                        tttt_CO2MassKg = Nothing
                    End If
                    tttt.dpaTTTTCO2MassKg.SetValue(i, tttt_CO2MassKg)

                    Dim unitLoadMW As TermiteDecimal = tttt.dpaUnitLoadMW.GetValue_Decimal(i)
                    ' Starts Null so that an hour without a load value stays Null, which monthly
                    ' prep then treats as an invalid hour.
                    Dim tttt_MWh As TermiteDecimal = TermiteDecimal.Null
                    If unitLoadMW.HasValue Then
                        ' MWh is load times op time; e.g. 300 MW over an op time of 0.5 gives 150.
                        tttt_MWh.Value = unitLoadMW.GetValueOrDefault * unitTime.GetValueOrDefault
                    End If
                    tttt.dpaTTTTMWh.SetValue(i, tttt_MWh)
                End If
            Next

            ' No substitution for missing CO2 Kg data

            tttt.dpaTTTTCO2MassKg.RoundAllValues()

            ' The CO2 kg array was rounded just above, using the zero rounding digits set in
            ' InitDPAs. Saving adds both arrays to the dictionary captured in Setup; until this
            ' runs, the monthly step cannot find them.
            tttt.SaveNewReportDPAs()

            Return okay
        End Function
#End Region

#Region "Calculate monthly data (MW-hr and CO2 Kg) (for Breeze XML files)"
        ''' <summary>
        ''' Runs step 2 for each unit/stack with a TTTT limit record and fills customMonthlyTTTTData
        ''' with one record per month. It reads the hourly arrays that PrepareHourlyData saved, so
        ''' it must run after that step.
        ''' </summary>
        Public Shared Function PrepareMonthlyData( _
            ByVal mp As MonitoringPlan, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal firstDateInQuarter As Date, _
            ByVal reportHourlyData As DPADictionary, _
            ByVal customMonthlyTTTTData As MonthlyDictionary(Of LantarelNSPS4TMonthlyData) _
            ) As Boolean
            Const funcName As String = "SubpartTTTT.PrepareMonthlyData"

            Dim okay As Boolean = True

            Dim hourlyConfigRecord As BreezeHourlyConfigRecord = Nothing

            Dim configKey As String
            For Each usp In mp.UnitsStacksPipes_
                configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTLimit, Nothing)
                If breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                    okay = okay And PrepareMonthlyData_OneUSP(mp, usp, breezeHourlyConfigRecords, firstDateInQuarter, reportHourlyData, customMonthlyTTTTData)
                End If
            Next

            Return okay
        End Function

        ''' <summary>
        ''' Creates the current quarter's monthly records for one unit, then adds each op hour on or
        ''' after the compliance start date to its month's counts and totals.
        ''' </summary>
        Private Shared Function PrepareMonthlyData_OneUSP( _
            ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal firstDateInQuarter As Date, _
            ByVal reportHourlyData As DPADictionary, _
            ByVal customMonthlyTTTTData As MonthlyDictionary(Of LantarelNSPS4TMonthlyData) _
            ) As Boolean

            Const funcName As String = "SubpartTTTT-PrepareMonthlyData_OneUSP"
            ' With the step 2 number, Setup only loads arrays; it neither requires nor rejects the
            ' TTTT output arrays.
            Dim stepNumber = KDStepTTTT.Step2_MonthlyDataPrep

            Dim okay As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            ' Setup dpas and keys, load dpas as needed
            Dim tttt As New ReportKeysAndDPAs
            ' The CO2 kg and MWh arrays loaded here are the ones step 1 saved under the same keys.
            okay = okay And tttt.Setup(breezeHourlyConfigRecords, mp, usp, firstDateInQuarter, reportHourlyData, stepNumber)
            ' Don't need to initialize dpas -- ReportKeysAndDPAs.Setup() loads the dpas we need

            If Not okay Then Return False


            Dim configKey As String

            Dim hourlyConfigRecord As BreezeHourlyConfigRecord = Nothing

            ' Make sure all the monthly datasets are initialized
            ' This step is to make sure that (1) we see at least 12 months for the 12-op-month technique later on
            '                                (2) when we go to set the monthly emissions XML file for the 12-op-month technique later on, everything is correct
            configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTStart, Nothing)
            ' A unit without a start-date record gets no monthly records this quarter.
            If Not breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                Return okay
            End If
            Dim usp_TTTT_Date As Date = hourlyConfigRecord.DataSourceDate
            If usp_TTTT_Date > lastDateInQuarter Then
                ' Unit/stack doesn't need to record Subpart TTTT data this quarter
                Return okay
            End If
            Dim dateMonthFirst As Date
            ' Months begin at whichever is later, the quarter start or the compliance start date.
            If usp_TTTT_Date > firstDateInQuarter Then
                dateMonthFirst = usp_TTTT_Date
            Else
                dateMonthFirst = firstDateInQuarter
            End If
            Dim dateMonthLimit As Date = lastDateInQuarter
            Dim dateMonth As Date = dateMonthFirst
            ' Adds one record per month through the quarter's last date-time; e.g. a quarter from
            ' Jan 1 to Mar 31 gives Jan 1, Feb 1 and Mar 1, while a start date of Feb 15 gives Feb
            ' 15 and Mar 15. The records exist even when there are no op hours, so later steps
            ' find every month.
            Do While dateMonth < dateMonthLimit
                customMonthlyTTTTData.Add(usp.ID_, dateMonth, New LantarelNSPS4TMonthlyData With {.USPID = usp.ID_, .Year = dateMonth.Year, .Month = dateMonth.Month})
                dateMonth = dateMonth.AddMonths(1)
            Loop


            ' Checked only after the empty monthly records are added, so a non-operating unit
            ' still has its months, with OpHours left unset.
            If Not tttt.dpaUnitTime.IsAnyValueNonZero Then
                ' There are no op-hours this quarter.
                ' The missing-data-substitution procedure does not substitute into unit/stack op time during missing hours in non-op time.
                ' Therefore, the unit operating time array contains either EPA_NULL values, or zeroes.
                ' In Step 2, we use non-zero unit/stack op time to drive the calculation -- zero-value op time means “unit/stack did not operate this hour”
                ' Therefore, if there are no op-hours this quarter, we have no data to prepare. --> exit.
                Return okay
            End If


            For i As Integer = 0 To tttt.dpaUnitTime.Count - 1
                If tttt.IsOpHour(i) Then
                    Dim hourStartTime As Date = tttt.dpaUnitTime.TimestampForIndex(i)
                    ' In a quarter where the start date falls partway through, hours before it
                    ' don't count.
                    If hourStartTime < usp_TTTT_Date Then Continue For
                    ' Looks up this hour's month among the records created above.
                    Dim monthData As LantarelNSPS4TMonthlyData = customMonthlyTTTTData.Item(usp.ID_, hourStartTime)

                    Dim unitMW As TermiteDecimal = tttt.dpaTTTTMWh.GetValue_Decimal(i)
                    Dim tttt_CO2MassKg As TermiteDecimal = tttt.dpaTTTTCO2MassKg.GetValue_Decimal(i)

                    ' Every op hour counts toward OpHours, even when its data is missing.
                    monthData.OpHours = monthData.OpHours.GetValueOrDefault + 1
                    If tttt_CO2MassKg.HasValue AndAlso unitMW.HasValue Then
                        '- Only sum tttt_CO2MassKg when "valid" -- if co2MassRateTonPerHr and/or unitMW is null, then ignore this hour
                        monthData.ValidOpHours = monthData.ValidOpHours.GetValueOrDefault + 1
                        ' e.g. an hour with 909.1 kg and 150 MWh adds one valid hour and both
                        ' amounts; an hour missing either value adds only to OpHours, which lowers
                        ' the valid-hour percent later.
                        monthData.CO2Kg = monthData.CO2Kg.GetValueOrDefault + tttt_CO2MassKg.GetValueOrDefault
                        monthData.EnergyOutputMWh = monthData.EnergyOutputMWh.GetValueOrDefault + unitMW.GetValueOrDefault
                    End If

                End If

            Next


            Return okay
        End Function
#End Region

#Region "Copy monthly data from custom storage to Emissions data (for Breeze XML files)"
        ''' <summary>
        ''' Appends every current-quarter monthly record, for all units and in dictionary order, to
        ''' the emissions data. Nothing is filtered or checked, so okay is always True.
        ''' </summary>
        Public Shared Function CopyMonthlyDataToEmissionsData( _
            ByVal customMonthlyTTTTData_CurrentQtr As MonthlyDictionary(Of LantarelNSPS4TMonthlyData), _
            ByVal emissionsData As Emissions _
            ) As Boolean
            Dim okay As Boolean = True

            For Each mo In customMonthlyTTTTData_CurrentQtr.Values
                emissionsData.LantarelNSPS4TMonthlyData.Add(mo)
            Next

            Return okay
        End Function
#End Region

#Region "Load history monthly data"
        ''' <summary>
        ''' Runs history loading for each unit with a TTTT limit record, adding earlier quarters'
        ''' monthly records to customMonthlyTTTTData_History for the 12-op-month lookback.
        ''' </summary>
        Public Shared Function LoadHistoryMonthlyData( _
            ByVal mp As MonitoringPlan, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal firstDateInQuarter As Date, _
            ByVal history As HistoryData, _
            ByVal customMonthlyTTTTData_CurrentQtr As MonthlyDictionary(Of LantarelNSPS4TMonthlyData), _
            ByVal customMonthlyTTTTData_History As MonthlyDictionary(Of LantarelNSPS4TMonthlyData) _
            ) As Boolean
            Const funcName As String = "SubpartTTTT.LoadHistoryMonthlyData"

            Dim okay As Boolean = True

            Dim hourlyConfigRecord As BreezeHourlyConfigRecord = Nothing

            Dim configKey As String
            For Each usp In mp.UnitsStacksPipes_
                configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTLimit, Nothing)
                If breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                    okay = okay And LoadHistoryMonthlyData_OneUSP(mp, usp, breezeHourlyConfigRecords, firstDateInQuarter, history, _
                                                                  customMonthlyTTTTData_CurrentQtr, customMonthlyTTTTData_History)
                End If
            Next

            Return okay
        End Function
        ''' <summary>
        ''' Loads one unit's monthly records from earlier quarters, going backwards one quarter at a
        ''' time. It loads only when the unit became subject before this quarter and operated in
        ''' some month of this quarter.
        ''' </summary>
        Private Shared Function LoadHistoryMonthlyData_OneUSP( _
            ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal firstDateInQuarter As Date, _
            ByVal history As HistoryData, _
            ByVal customMonthlyTTTTData_CurrentQtr As MonthlyDictionary(Of LantarelNSPS4TMonthlyData), _
            ByVal customMonthlyTTTTData_History As MonthlyDictionary(Of LantarelNSPS4TMonthlyData) _
            ) As Boolean

            Const funcName As String = "LoadHistoryMonthlyData_OneUSP"

            Dim okay As Boolean = True
            Dim criticalError As Boolean = False
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            Dim tttt As New ReportKeysAndDPAs
            If Not okay Then Return False

            Dim configKey As String

            ' Note: TTTT_Date == compliance start date
            '       TTTT_Constant == "Is unit/stack subject to Subpart TTTT?"
            '       "Is unit/stack subject to Subpart TTTT during this quarter" == (TTTT_Constant=1) and (TTTT_Date <= lastDateInQuarter)

            Dim hourlyConfigRecord As BreezeHourlyConfigRecord = Nothing

            configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTStart, Nothing)
            If Not breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                Return okay
            End If
            Dim usp_TTTT_Date As Date = hourlyConfigRecord.DataSourceDate
            ' Not subject yet this quarter, so there is nothing to load.
            If usp_TTTT_Date > lastDateInQuarter Then
                Return okay
            End If

            ' When compliance starts within this quarter, there are no earlier compliance months
            ' to load.
            If firstDateInQuarter <= usp_TTTT_Date Then
                ' No need to load history monthly data -- this quarter is the first quarter for which the unit/stack records 12-op-month data.
                '  -> No need to load previous monthly data (no history exists)
                Return okay
            End If


            ' Is there at least 1 month this quarter (on or after the compliance start date) in which this unit/stack operated?
            Dim month1FirstDateWithOpTime As Date? = Nothing
            Dim msd As LantarelNSPS4TMonthlyData = Nothing

            ' Scans this unit's current-quarter records for the earliest month on or after the
            ' start date with nonzero OpHours; the result is only used below as a yes/no flag.
            For Each msd_CurrentQtr In customMonthlyTTTTData_CurrentQtr.Values
                If msd_CurrentQtr.USPID = usp.ID_ AndAlso msd_CurrentQtr.FirstDateOfMonth_.HasValue Then
                    If msd_CurrentQtr.FirstDateOfMonth_.Value >= usp_TTTT_Date Then
                        ' OpHours.Value is converted to Boolean, so any nonzero count passes.
                        If msd_CurrentQtr.OpHours.HasValue AndAlso msd_CurrentQtr.OpHours.Value Then
                            If Not month1FirstDateWithOpTime.HasValue OrElse month1FirstDateWithOpTime.Value > msd_CurrentQtr.FirstDateOfMonth_.Value Then
                                month1FirstDateWithOpTime = msd_CurrentQtr.FirstDateOfMonth_.Value
                            End If
                        End If
                    End If
                End If
            Next
            ' Not finding such a month is only a notice; the method then returns True without
            ' loading.
            If Not month1FirstDateWithOpTime.HasValue Then
                ' Didn't find any op-hours this quarter 
                ' -> No need to load previous monthly data (we need to update the monthly history XML file only in months where the unit/stack operated)
                MessageRaising.RaiseMessage(SeverityLevel.Notice, "BEM-1120", String.Format("No months with op-time were found for Subpart TTTT for unit '{0}' for this quarter", usp.ID_))
            End If


            If month1FirstDateWithOpTime.HasValue Then
                ' Need to load previous monthly data 
                '  - to calculate the 12-op-month technique, which goes back in time to find the previous set of op-months.

                Dim doneLoading As Boolean = False
                ' yearCount counts op months. It starts at 1, each loaded month with nonzero
                ' OpHours adds one, and loading stops once it reaches 12.
                Dim yearCount As Integer = 1
                ' The first history quarter is the one before this one; e.g. a quarter starting
                ' 2022-07-01 loads 2022-04-01 first, then 2022-01-01, and so on.
                Dim dateQ As Date = firstDateInQuarter.AddMonths(-3)
                Do While Not doneLoading

                    ' Load monthly dataset from history XML file
                    Dim historyMonthlyData As IList(Of LantarelNSPS4TMonthlyData) = history.Loader.LoadTTTTMonthlyData(mp.ORISCode_, usp.ID_, dateQ)

                    ' A Nothing result and an empty list are both critical: loading stops, and the
                    ' summary messages after the loop are raised.
                    If historyMonthlyData Is Nothing Then
                        ' History data is not available
                        MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-1154", String.Format("History XML file is missing for {0} Q{1} for unit '{2}'. Cannot load Lantarel Subpart TTTT monthly history data.", dateQ.Year, CalendarRoutines.GetQuarterNumber(dateQ), usp.ID_))
                        okay = False
                        criticalError = True
                        doneLoading = True
                    ElseIf historyMonthlyData.Count = 0 Then
                        ' History data from XML file is not available
                        MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-1121", String.Format("Lantarel Subpart TTTT monthly data is missing in XML file for {0} Q{1} for unit '{2}'", dateQ.Year, CalendarRoutines.GetQuarterNumber(dateQ), usp.ID_))
                        okay = False
                        criticalError = True
                        doneLoading = True
                    Else
                        ' Copy history monthly datasets to customMonthlyTTTTData_History()
                        For Each msd In historyMonthlyData
                            ' A record without a first-of-month date is skipped with an error but
                            ' does not stop loading.
                            If Not msd.FirstDateOfMonth_.HasValue Then
                                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1122", String.Format("Lantarel Subpart TTTT monthly data has invalid date in XML file for {0} Q{1} for unit '{2}'", dateQ.Year, CalendarRoutines.GetQuarterNumber(dateQ), usp.ID_))
                                Continue For
                            End If
                            ' Any nonzero OpHours counts the month as an op month.
                            If msd.OpHours.GetValueOrDefault Then yearCount += 1
                            ' Records are keyed by the USPID read from the file.
                            customMonthlyTTTTData_History.Add(msd.USPID, msd.FirstDateOfMonth_.Value, msd)
                        Next

                        ' Loading stops at 12 counted op months, or when the loaded quarter starts
                        ' on or before the compliance start date, since earlier quarters cannot
                        ' hold compliance months. e.g. a start of 2021-05-10 stops after loading
                        ' the quarter that begins 2021-04-01.
                        If yearCount >= 12 Then
                            doneLoading = True
                        ElseIf usp_TTTT_Date >= dateQ Then
                            ' TTTT_Date == compliance start date
                            ' Reached the TTTT compliance period start quarter
                            doneLoading = True
                        Else
                            ' Load previous quarter -- still don't have 12 op-months
                            dateQ = dateQ.AddMonths(-3)
                        End If
                    End If
                Loop
                ' Raised once after the loop, and the method returns False.
                If criticalError Then
                    MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Medium, "BEM-1123", "Cannot load Lantarel Subpart TTTT monthly history data from history XML file(s). Cannot calculate Subpart TTTT compliance data.")
                    MessageRaising.RaiseMessage(SeverityLevel.Notice, UserDisplayLevel.Medium, "BEM-1152", "May need to re-generate emissions XML files for previous quarters. See log file for additional information.")
                    MessageRaising.RaiseMessage(SeverityLevel.Notice, "BEM-1153", "For Subpart TTTT, Breeze calculates monthly values and adds them to the quarterly emissions XML files. These additional monthly values are not recognized by EPA and appear as comments. However, Breeze requires them for Subpart TTTT 12-op-month calculations.")
                    Return okay
                End If
            End If

            Return okay
        End Function
#End Region

#Region "Determine whether this quarter is a 'First quarter', 'compliance period end quarter', 'neither first nor compliance period end quarter'"

#Region "Prepare 12-op-month compliance data"
        ''' <summary>
        ''' For each unit with a TTTT limit record, builds one summary record and adds it to
        ''' emissionsData. Month lookups use customMonthlyTTTTData_History for both the current
        ''' quarter's months and earlier ones, so that dictionary must hold the current quarter's
        ''' records by the time this runs.
        ''' </summary>
        Public Shared Function Prepare12MonthComplianceData( _
            ByVal mp As MonitoringPlan, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal firstDateInQuarter As Date, _
            ByVal customMonthlyTTTTData_History As MonthlyDictionary(Of LantarelNSPS4TMonthlyData), _
            ByVal emissionsData As Emissions _
            ) As Boolean

            Dim okay As Boolean = True

            Dim hourlyConfigRecord As BreezeHourlyConfigRecord = Nothing

            Dim configKey As String
            For Each usp In mp.UnitsStacksPipes_
                configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTLimit, Nothing)
                If breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                    okay = okay And Prepare12MonthComplianceData_OneUSP(mp, usp, breezeHourlyConfigRecords, firstDateInQuarter, customMonthlyTTTTData_History, emissionsData)
                End If
            Next

            Return okay
        End Function

        ''' <summary>
        ''' Builds one unit's summary. It reads the limit and start date, checks each month from the
        ''' later of quarter start and start date through the quarter's end, and then sets the
        ''' no-period-ended indicator from what those months found.
        ''' </summary>
        Private Shared Function Prepare12MonthComplianceData_OneUSP( _
            ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal firstDateInQuarter As Date, _
            ByVal customMonthlyTTTTData_History As MonthlyDictionary(Of LantarelNSPS4TMonthlyData), _
            ByVal emissionsData As Emissions _
            ) As Boolean

            Dim okay As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            Dim ttttComplianceStartDate As Date? = Nothing
            Dim dateMonthFirst As Date

            Dim summaryData As New NSPS4TSummaryData
            summaryData.USPID = usp.ID_
            okay = okay And DetermineTTTTLimitAndStartDate(mp, usp, breezeHourlyConfigRecords, summaryData, ttttComplianceStartDate)

            ' No summary record is added for a unit whose limit or start date could not be read,
            ' or whose start date is after the quarter.
            If okay AndAlso ttttComplianceStartDate.HasValue AndAlso lastDateInQuarter >= ttttComplianceStartDate.Value Then
                ' Start with the later of the first day of the quarter and the compliance start date
                dateMonthFirst = firstDateInQuarter
                If ttttComplianceStartDate.Value > firstDateInQuarter Then
                    dateMonthFirst = ttttComplianceStartDate.Value
                End If

                Dim anyOpMonthThisQuarter As Boolean = False
                Dim anyCompliancePeriodEndedThisQuarter As Boolean = False

                Dim dateMonth As Date = dateMonthFirst
                ' Each month is checked separately, so one quarter can end up to three compliance
                ' periods, each adding its own period record.
                Do While dateMonth < lastDateInQuarter
                    Dim isThisMonthAnOpMonth As Boolean = False
                    Dim does12MonthCompliancePeriodEndWithThisMonth As Boolean = False
                    okay = okay And Determine12OpMonthCompliance(mp, usp, dateMonth, ttttComplianceStartDate.Value, customMonthlyTTTTData_History, summaryData, isThisMonthAnOpMonth, does12MonthCompliancePeriodEndWithThisMonth)
                    anyOpMonthThisQuarter = anyOpMonthThisQuarter Or isThisMonthAnOpMonth
                    anyCompliancePeriodEndedThisQuarter = anyCompliancePeriodEndedThisQuarter Or does12MonthCompliancePeriodEndWithThisMonth
                    dateMonth = dateMonth.AddMonths(1)
                Loop

                ' Item0 means at least one period ended this quarter; otherwise Item1 is set, with
                ' a comment telling whether the unit operated.
                If anyCompliancePeriodEndedThisQuarter Then
                    summaryData.NoCompliancePeriodEndedIndicator = XmlEmissions.IndicatorType.Item0
                    summaryData.NoCompliancePeriodEndedComment = ""
                ElseIf anyOpMonthThisQuarter Then
                    ' The source operated, but hasn't yet reached 12 op-months since it became subject to Subpart TTTT
                    summaryData.NoCompliancePeriodEndedIndicator = XmlEmissions.IndicatorType.Item1
                    summaryData.NoCompliancePeriodEndedComment = String.Format(cNoCompliancePeriodComment_Initial, ttttComplianceStartDate.Value)
                Else
                    ' The source did not operate this quarter
                    summaryData.NoCompliancePeriodEndedIndicator = XmlEmissions.IndicatorType.Item1
                    summaryData.NoCompliancePeriodEndedComment = cNoCompliancePeriodComment_NoOpTime
                End If

                ' Added even if a month's check failed, as long as the limit and start date were
                ' read.
                emissionsData.NSPS4TSummaryData.Add(summaryData)
            End If

            Return okay
        End Function
#End Region

#Region "Determine Limit and First Compliance Period Start Date for Unit/Stack for 12-op-month logic"
        ''' <summary>
        ''' Reads the limit and start-date records. A CTOUT limit sets the standard code to T12OM
        ''' and the load code to N, which Determine12OpMonthLimit and PrepareQ4Data_OneUSP rely on.
        ''' Returns False on a missing record or on any other constant, and the start date stays
        ''' Nothing when its record is missing.
        ''' </summary>
        Private Shared Function DetermineTTTTLimitAndStartDate( _
            ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal summaryData As NSPS4TSummaryData, _
            ByRef ttttComplianceStartDate As Date? _
            ) As Boolean

            Dim configKey As String
            Dim okay As Boolean = True
            Dim hourlyConfigRecord As BreezeHourlyConfigRecord = Nothing
            ttttComplianceStartDate = Nothing

            ' Note: TTTT_Constant == Subpart TTTT limit configuration
            '       TTTT_Date == compliance start date

            ' Load TTTT_Constant record
            configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTLimit, Nothing)
            If Not breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                okay = False
            Else
                If hourlyConfigRecord.DataSourceConstant = DataSourceConstantEnum.CTOUT Then
                    ' 12-op-month limit
                    summaryData.CO2EmissionStandardCode = NSPS4TEmissionStandardCodeType.T12OM
                    summaryData.ElectricalLoadCode = NSPS4TElectricalLoadCodeType.N
                Else
                    ' Error
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1124", String.Format("Subpart TTTT limit '{0}' is not recognized.", hourlyConfigRecord.DataSourceConstant.ToString))
                    okay = False
                End If

                ' Load TTTT_Date record
                configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTStart, Nothing)
                ' The start date is still read when the limit constant is unrecognized, but okay
                ' stays False.
                If Not breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                    okay = False
                Else
                    ttttComplianceStartDate = hourlyConfigRecord.DataSourceDate
                End If

            End If

            Return okay
        End Function
#End Region

#Region "Determine whether THIS month ends a Subpart TTTT 12-op-month compliance period"
        ''' <summary>
        ''' Decides whether a 12-op-month period ends with firstDateInMonth and, if so, passes its
        ''' totals to Calculate12OpMonthComplianceData. The two ByRef flags report whether the month
        ''' is an op month and whether a period ended.
        ''' </summary>
        Private Shared Function Determine12OpMonthCompliance( _
            ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal firstDateInMonth As Date, _
            ByVal ttttComplianceStartDate As Date, _
            ByVal customMonthlyTTTTData_History As MonthlyDictionary(Of LantarelNSPS4TMonthlyData), _
            ByVal summaryData As NSPS4TSummaryData, _
            ByRef isThisMonthAnOpMonth As Boolean, _
            ByRef does12MonthCompliancePeriodEndWithThisMonth As Boolean _
            ) As Boolean
            Dim okay As Boolean = True

            ' A 12-op-month compliance period ends with this month only if this month is an op month.
            ' Look back month by month (months without op hours don't count) until 12 op months are found
            ' or the compliance start date is reached.

            Dim monthlyData As LantarelNSPS4TMonthlyData = Nothing

            isThisMonthAnOpMonth = False
            does12MonthCompliancePeriodEndWithThisMonth = False

            ' The month itself must be in the dictionary. If it is missing, an exception message
            ' is raised and False is returned before either flag is set.
            If Not customMonthlyTTTTData_History.TryGetValue(usp.ID_, firstDateInMonth, monthlyData) Then
                MessageRaising.RaiseMessage(SeverityLevel.Exception, "BEM-1125", String.Format("Cannot find Lantarel Subpart TTTT monthly data for {0} {1}. Cannot calculate Subpart TTTT compliance data.", usp.ID_, firstDateInMonth.ToString))
                Return False ' Shouldn't ever happen...
            End If

            ' ----------------------------------------
            ' Step 2: This month's op hours (>=0)
            If monthlyData.OpHours.GetValueOrDefault = 0 Then
                ' No op hours this month - no compliance period ends this month
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1126", String.Format("Unit {0} did not operate during {1} month {2}. A Subpart TTTT 12-op-month compliance period does not end this month.", usp.ID_, firstDateInMonth.Year, firstDateInMonth.Month))
                Return okay
            End If

            ' ----------------------------------------
            ' This month contains at least some op time
            ' Clear the monthly data record and start [re-]totaling
            monthlyData = Nothing
            isThisMonthAnOpMonth = True

            Dim monthsInCount As Integer = 0

            ' The lookback begins with the month itself, so that month counts as the first of the
            ' twelve.
            Dim lookbackFirstDateInMonth As Date = firstDateInMonth
            Dim totalCO2Kg As Decimal = 0
            Dim totalMWh As Decimal = 0
            Dim totalOpHours As Integer = 0
            Dim totalValidOpHours As Integer = 0
            ' Stays MaxValue until an op month is counted; because the current month has op hours,
            ' it is always replaced on the first pass.
            Dim firstMonthInCount As Date = Date.MaxValue
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1127", "================================================================================")
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1128", String.Format("Subpart TTTT monthly data for unit '{0}' ending {1:MMMM yyyy}", usp.ID_, firstDateInMonth))
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1129", String.Format("  {0,-7} {1,5} {2,8} {3,12:0.00} {4,15}", "Month", "OpHrs", "ValidHrs", "MWh", "CO2 kg"))
            ' e.g. checking 2023-03 when 2022-12 and 2022-11 had zero op hours walks back to
            ' 2022-02 to collect 12 op months, so the period begins in 2022-02 and ends in
            ' 2023-03.
            Do
                ' For each month, going back in time:
                ' If the month has zero op hours
                '    Don't count it towards the 12-op-month compliance period (it's not an op month)
                ' Else
                '    Increment MonthCount and add the month's CO2Kg, MWh, OpHours and ValidOpHours to the totals
                ' Stop when MonthCount == 12 or the TTTT start date has been passed

                If Not customMonthlyTTTTData_History.TryGetValue(usp.ID_, lookbackFirstDateInMonth, monthlyData) Then
                    ' A missing month is logged and marks failure, but the lookback keeps going,
                    ' so the totals simply lack that month.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1130", String.Format("Cannot find Lantarel Subpart TTTT monthly data for unit '{0}' {1:yyyy MMM} in history XML file. Cannot calculate Subpart TTTT 12-op-month compliance data.", usp.ID_, lookbackFirstDateInMonth))
                    okay = False
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1131", String.Format("  {0,-7} {1,5} {2,8} {3,12:0.00} {4,15}", lookbackFirstDateInMonth.ToString("yyyy-MM"), monthlyData.OpHours.GetValueOrDefault, monthlyData.ValidOpHours.GetValueOrDefault, monthlyData.EnergyOutputMWh.GetValueOrDefault, monthlyData.CO2Kg.GetValueOrDefault))
                    If monthlyData.OpHours.GetValueOrDefault > 0 Then
                        monthsInCount += 1
                        totalOpHours += monthlyData.OpHours.GetValueOrDefault
                        totalValidOpHours += monthlyData.ValidOpHours.GetValueOrDefault
                        totalCO2Kg += monthlyData.CO2Kg.GetValueOrDefault
                        totalMWh += monthlyData.EnergyOutputMWh.GetValueOrDefault

                        ' Track the first month with op hours in compliance-period count
                        ' This value will be >= ttttComplianceStartDate
                        firstMonthInCount = lookbackFirstDateInMonth
                    End If
                End If

                ' The lookback stops once 12 op months are counted or once it moves before the
                ' first day of the start date's month; e.g. a start of 2021-06-20 lets 2021-06-01
                ' be checked but not 2021-05-01.
                lookbackFirstDateInMonth = lookbackFirstDateInMonth.AddMonths(-1)
            Loop While (monthsInCount < 12) AndAlso (lookbackFirstDateInMonth >= New Date(ttttComplianceStartDate.Year, ttttComplianceStartDate.Month, 1))
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1132", String.Format("  {0,-7} {1,5} {2,8} {3,12:0.00} {4,15}", "TOTAL", totalOpHours, totalValidOpHours, totalMWh, totalCO2Kg))
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1133", "================================================================================")

            ' ----------------------------------------
            ' A compliance period ends with this month only if 12 op months were found
            If monthsInCount = 12 Then
                ' Only exactly twelve op months make a period, which begins at the earliest
                ' counted op month and ends with this month.
                does12MonthCompliancePeriodEndWithThisMonth = True

                Dim ttttPeriodBeginDate As Date = firstMonthInCount
                Dim ttttPeriodDateOfLastOpMonth As Date = firstDateInMonth
                Dim ttttPeriodOpHourCount As Integer = totalOpHours
                Dim ttttPeriodValidOpHourCount As Integer = totalValidOpHours
                Dim ttttPeriodCO2KgSum As Decimal = totalCO2Kg
                Dim ttttPeriodMWhSum As Decimal = totalMWh
                ' The totals are copied into named values and passed on; that call adds one
                ' compliance-period record to summaryData.
                okay = okay And Calculate12OpMonthComplianceData(ttttPeriodBeginDate, ttttPeriodDateOfLastOpMonth, ttttPeriodOpHourCount, ttttPeriodValidOpHourCount, ttttPeriodCO2KgSum, ttttPeriodMWhSum, summaryData)

                ' ----------------------------------------
            ElseIf monthsInCount < 12 Then
                ' During the first 12 months of the unit becoming subject to Subpart TTTT, the unit doesn't have 12 op months -> no compliance period ends this month
                MessageRaising.RaiseMessage(SeverityLevel.Notice, "BEM-1134", String.Format("Only found {0} operating months. A Subpart TTTT 12-op-month compliance period does not end {1:MMMM yyyy}.", monthsInCount, firstDateInMonth))
                does12MonthCompliancePeriodEndWithThisMonth = False ' No compliance period ends with this month.
                ' ----------------------------------------
            Else
                ' ERROR
                okay = False
                MessageRaising.RaiseMessage(SeverityLevel.Exception, "BEM-1135", String.Format("Found {0} operating months, but expected 12. Cannot calculate Subpart TTTT 12-op-month compliance data for {1:MMMM yyyy}.", monthsInCount, firstDateInMonth))
                does12MonthCompliancePeriodEndWithThisMonth = False ' No compliance period ends with this month.
                ' ----------------------------------------
            End If


            Return okay
        End Function
#End Region

#Region "Calculate 12-op-month compliance data"
        ''' <summary>
        ''' Accepts one "rolling-average 12-op-month" compliance period's worth of data. Calculates the average emission rate. Compares rate to limit.
        ''' </summary>
        ''' <param name="firstDateInFirstMonthOfCompliancePeriod"></param>
        ''' <param name="firstDateInLastMonthOfCompliancePeriod"></param>
        ''' <param name="opHourCount"></param>
        ''' <param name="validOpHourCount"></param>
        ''' <param name="co2KgSum"></param>
        ''' <param name="mwhSum"></param>
        ''' <param name="summaryData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function Calculate12OpMonthComplianceData( _
           ByVal firstDateInFirstMonthOfCompliancePeriod As Date, _
           ByVal firstDateInLastMonthOfCompliancePeriod As Date, _
           ByVal opHourCount As Integer, _
           ByVal validOpHourCount As Integer, _
           ByVal co2KgSum As Decimal, _
           ByVal mwhSum As Decimal, _
           ByVal summaryData As NSPS4TSummaryData _
           ) As Boolean

            Dim okay As Boolean = True


            ' This is the sum of kg over the sum of MWh, not an average of monthly rates. A zero
            ' MWh total makes the Decimal division throw DivideByZeroException.
            Dim avgCO2KgPerMWh As Decimal = co2KgSum / mwhSum
            ' Both branches round to the nearest 10 with halves away from zero; e.g. 426.44 →
            ' 42.644 → 43 → 430, and 455.0 → 45.5 → 46 → 460.
            If avgCO2KgPerMWh < 1000 Then
                ' Round to 0 digits then to 10s digit  (600, not 600.3)
                avgCO2KgPerMWh = Math.Round(avgCO2KgPerMWh / 10, 0, MidpointRounding.AwayFromZero) * 10
            Else
                ' Round to 0 digits then to 10s digit  (600, not 600.3)
                avgCO2KgPerMWh = Math.Round(avgCO2KgPerMWh / 10, 0, MidpointRounding.AwayFromZero) * 10
            End If

            ' opHourCount is at least 12 here, because each of the twelve counted months had
            ' OpHours above zero. e.g. 7,980 valid hours of 8,400 gives 95.0, while 7,930 gives
            ' 94.40, which rounds to 94.
            Dim pctValidOpHours As Decimal = CDec(validOpHourCount) / CDec(opHourCount) * 100
            pctValidOpHours = Math.Round(pctValidOpHours, 0, MidpointRounding.AwayFromZero)


            ' COMPLIANCE_PERIOD.AverageCO2EmissionRate = Sum(Month.CO2Kg) / Sum(Month.EnergyOutputMWh)
            ' COMPLIANCE_PERIOD.PercentValidOpHours = COMPLIANCE_PERIOD.ValidOpHours / COMPLIANCE_PERIOD.OpHours * 100

            Dim cp As New NSPS4TCompliancePeriodData
            cp.BeginYear = firstDateInFirstMonthOfCompliancePeriod.Year.ToString
            ' Enum.Parse with a numeric string returns the MonthType member whose underlying value
            ' is that number.
            cp.BeginMonth = CType(System.Enum.Parse(GetType(MonthType), firstDateInFirstMonthOfCompliancePeriod.Month.ToString), MonthType)
            cp.EndYear = firstDateInLastMonthOfCompliancePeriod.Year.ToString
            cp.EndMonth = CType(System.Enum.Parse(GetType(MonthType), firstDateInLastMonthOfCompliancePeriod.Month.ToString), MonthType)

            cp.CO2EmissionRateUOMCode = NSPS4TCO2EmissionRateUOMCodeType.KgPerMegawattHour
            cp.AverageCO2EmissionRate = avgCO2KgPerMWh.ToString
            cp.PercentValidOpHours = pctValidOpHours.ToString
            cp.ViolationOfCO2StandardComment = ""

            Dim limit As Decimal
            ' An unknown code marks a violation with an error comment and returns False, but the
            ' period record is still added at the end.
            If Not Determine12OpMonthLimit(summaryData.CO2EmissionStandardCode, limit) Then
                cp.ViolationOfCO2StandardIndicator = XmlEmissions.IndicatorType.Item1
                cp.ViolationOfCO2StandardComment = cViolationOfCO2StandardComment_Error
                MessageRaising.RaiseMessage(SeverityLevel.Exception, "BEM-1138", String.Format("Unrecognized Subpart TTTT emission limit. Cannot determine Subpart TTTT 12-op-month compliance for {0:MMMM yyyy}.", firstDateInLastMonthOfCompliancePeriod))
                okay = False
            ElseIf avgCO2KgPerMWh > limit Then
                MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Medium, "BEM-1139", String.Format("Unit {0} is not in compliance with Subpart TTTT limit for 12-operating-month period ending {1:MMMM yyyy}.", summaryData.USPID, firstDateInLastMonthOfCompliancePeriod))
                MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Medium, "BEM-1140", String.Format("Subpart TTTT limit = {0};  12-month CO2 average rate = {1}  ({2:MMMM yyyy})", limit, avgCO2KgPerMWh, firstDateInLastMonthOfCompliancePeriod))

                cp.ViolationOfCO2StandardIndicator = XmlEmissions.IndicatorType.Item1
                cp.ViolationOfCO2StandardComment = String.Format(cViolationOfCO2StandardComment_OverLimit, avgCO2KgPerMWh, limit)
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-1141", String.Format("Subpart TTTT limit = {0};  12-month CO2 average rate = {1}  ({2:MMMM yyyy})", limit, avgCO2KgPerMWh, firstDateInLastMonthOfCompliancePeriod))
                cp.ViolationOfCO2StandardIndicator = XmlEmissions.IndicatorType.Item0
                cp.ViolationOfCO2StandardComment = cViolationOfCO2StandardComment_NoneFound
            End If

            ' Checked independently of the CO2 result. A failure sets the violation indicator and
            ' appends its comment after any CO2 comment.
            If pctValidOpHours < cMinPctValidHours Then
                MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Medium, "BEM-1142", String.Format("Unit {0} is not in compliance with Subpart TTTT requirement for % valid hours for 12-operating-month period ending {1:MMMM yyyy}.", summaryData.USPID, firstDateInLastMonthOfCompliancePeriod))
                MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Medium, "BEM-1143", String.Format("Subpart TTTT requirement = {0}%;  12-month valid hours = {1}%", cMinPctValidHours, pctValidOpHours))
                cp.ViolationOfCO2StandardIndicator = XmlEmissions.IndicatorType.Item1
                cp.ViolationOfCO2StandardComment = (cp.ViolationOfCO2StandardComment & " " & String.Format(cViolationOfCO2StandardComment_TooManyInvalidHours, cMinPctValidHours)).Trim
            End If
            summaryData.NSPS4TCompliancePeriodData.Add(cp)

            Return okay
        End Function

        ''' <summary>
        ''' Only T12OM is known, and it maps to a limit of 450 in the same kg-per-MWh unit as the
        ''' rate. Any other code raises an exception message and returns False, leaving limit
        ''' unchanged.
        ''' </summary>
        Private Shared Function Determine12OpMonthLimit( _
            ByVal co2EmissionStandardCode As NSPS4TEmissionStandardCodeType, _
            ByRef limit As Decimal _
            ) As Boolean

            If co2EmissionStandardCode = NSPS4TEmissionStandardCodeType.T12OM Then
                limit = 450
                Return True
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Exception, "BEM-1144", String.Format("Unknown Subpart TTTT emission standard code '{0}'. Cannot calculate Subpart TTTT 12-op-month compliance data.", [Enum].GetName(GetType(NSPS4TEmissionStandardCodeType), co2EmissionStandardCode)))
                Return False
            End If
        End Function
#End Region

#End Region


#Region "Prepare Q4 data"
        ''' <summary>
        ''' For each unit with a TTTT limit record, attaches fourth-quarter annual values to its
        ''' summary record. It reads emissionsData.NSPS4TSummaryData, so
        ''' Prepare12MonthComplianceData must have run first.
        ''' </summary>
        Public Shared Function PrepareQ4Data( _
            ByVal mp As MonitoringPlan, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal firstDateInQuarter As Date, _
            ByVal subpartTTTTUnits As IList(Of BreezeConfigSubpartTTTTUnit), _
            ByVal customMonthlyTTTTData_History As MonthlyDictionary(Of LantarelNSPS4TMonthlyData), _
            ByVal emissionsData As Emissions, _
            ByVal history As HistoryData _
        ) As Boolean
            Const funcName As String = "SubpartTTTT.PrepareQ4Data"

            Dim okay As Boolean = True

            Dim hourlyConfigRecord As BreezeHourlyConfigRecord = Nothing

            Dim configKey As String
            For Each usp In mp.UnitsStacksPipes_
                configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTLimit, Nothing)
                If breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                    okay = okay And PrepareQ4Data_OneUSP(mp, usp, breezeHourlyConfigRecords, firstDateInQuarter, subpartTTTTUnits, customMonthlyTTTTData_History, emissionsData, history)
                End If
            Next

            Return okay
        End Function

        ''' <summary>
        ''' Fills one unit's Q4 data: annual energy from summed monthly MWh, and potential output
        ''' from the configuration, checked against last year's Q4 value. Any value that cannot be
        ''' determined is left as placeholder text for the user to fill in.
        ''' </summary>
        Private Shared Function PrepareQ4Data_OneUSP( _
            ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
            ByVal firstDateInQuarter As Date, _
            ByVal subpartTTTTUnits As IList(Of BreezeConfigSubpartTTTTUnit), _
            ByVal customMonthlyTTTTData_History As MonthlyDictionary(Of LantarelNSPS4TMonthlyData), _
            ByVal emissionsData As Emissions, _
            ByVal history As HistoryData _
        ) As Boolean

            Const funcName As String = "SubpartTTTT-PrepareQ4Data_OneUSP"

            Dim okay As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

            Dim configKey As String
            Dim hourlyConfigRecord As BreezeHourlyConfigRecord = Nothing

            ' Note: TTTT_Date == compliance start date
            '       TTTT_Constant == "Is unit/stack subject to Subpart TTTT?"
            '       "Is unit/stack subject to Subpart TTTT during this quarter" == (TTTT_Constant=1) and (TTTT_Date <= lastDateInQuarter)

            configKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_TTTTStart, Nothing)
            ' A unit with no start-date record, or with a start date after the quarter, gets no Q4
            ' data.
            If Not breezeHourlyConfigRecords.TryGetValue(configKey, hourlyConfigRecord) Then
                Return okay
            Else
                If hourlyConfigRecord.DataSourceDate > lastDateInQuarter Then
                    Return okay
                End If
            End If


            ' Find the summary data for the unit/stack
            Dim summaryData As NSPS4TSummaryData = Nothing
            ' Takes the first summary record with this unit's ID.
            For Each item In emissionsData.NSPS4TSummaryData
                If item.USPID = usp.ID_ Then
                    summaryData = item
                    Exit For
                End If
            Next
            If summaryData Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Exception, "BEM-1145", String.Format("Cannot find Subpart TTTT summary data for unit {0}.", usp.ID_))
                Return False ' Shouldn't ever happen...
            End If


            Dim breezeUnitConfig As BreezeConfigSubpartTTTTUnit = Nothing
            For Each item In subpartTTTTUnits
                If item.UnitID = usp.ID_ Then
                    Dim firstYear As Integer? = item.GetFirstYear
                    Dim lastYear As Integer? = item.GetLastYear
                    ' Picks the first configuration entry for this unit whose year range covers
                    ' the quarter's year. A missing first year never matches, and a missing last
                    ' year leaves the range open; e.g. first year 2019 with no last year matches
                    ' 2024.
                    If firstYear.HasValue AndAlso firstYear.Value <= firstDateInQuarter.Year AndAlso (Not lastYear.HasValue OrElse lastYear.Value >= firstDateInQuarter.Year) Then
                        breezeUnitConfig = item
                        Exit For
                    End If
                End If
            Next
            ' Missing configuration raises a critical message, but processing continues with the
            ' placeholder text.
            If breezeUnitConfig Is Nothing Then
                ' The potential electric output must be supplied in the configuration for Q4 reporting
                MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.High, "BEM-1155", "You must supply the Subpart TTTT Potential Electric Output for Q4 reporting.")
            End If


            ' Placeholder left in the XML for any value that cannot be determined; the IsNumeric
            ' checks below tell the user to search for it.
            Const fillInThisValue As String = "FILL_IN_THIS_VALUE"

            Dim annualEnergySold_Text As String = fillInThisValue
            Dim annualPotentialElectricOutput_Text As String = fillInThisValue
            If Not breezeUnitConfig Is Nothing Then
                annualPotentialElectricOutput_Text = breezeUnitConfig.PotentialElectricOutput
            End If

            ' Energy is calculated only for load code N, which is set for the CTOUT limit;
            ' otherwise it stays as the placeholder.
            If summaryData.ElectricalLoadCode = NSPS4TElectricalLoadCodeType.N Then
                ' Calculate the value
                Dim existingMonth As LantarelNSPS4TMonthlyData = Nothing
                ' Fills in earlier quarters of the same year from history; e.g. for a quarter
                ' starting Oct 1 it checks Jan 1, Apr 1 and Jul 1. A quarter is loaded only when
                ' its first month is missing, and records already present are not replaced.
                Dim dateQ As Date = New Date(firstDateInQuarter.Year, 1, 1)
                Do While dateQ < firstDateInQuarter
                    If Not customMonthlyTTTTData_History.TryGetValue(usp.ID_, dateQ, existingMonth) Then
                        Dim historyMonthlyData As IList(Of LantarelNSPS4TMonthlyData) = history.Loader.LoadTTTTMonthlyData(mp.ORISCode_, usp.ID_, dateQ)
                        ' A missing history result is skipped here without a message; those months
                        ' then add nothing to the annual sum.
                        If Not historyMonthlyData Is Nothing Then
                            For Each msd In historyMonthlyData
                                If msd.FirstDateOfMonth_.HasValue AndAlso Not customMonthlyTTTTData_History.TryGetValue(msd.USPID, msd.FirstDateOfMonth_.Value, existingMonth) Then
                                    customMonthlyTTTTData_History.Add(msd.USPID, msd.FirstDateOfMonth_.Value, msd)
                                End If
                            Next
                        End If
                    End If
                    dateQ = dateQ.AddMonths(3)
                Loop

                Dim grossAnnualElectricOutput As Decimal? = Nothing
                ' The result is Nothing when no month of the year is in the dictionary, which
                ' leaves the placeholder in place.
                okay = okay And CalculateGrossAnnualElectricOutput(usp, lastDateInQuarter, customMonthlyTTTTData_History, grossAnnualElectricOutput)
                ' The annual electric output for Q4 includes electric output for Q1, Q2, Q3, and Q4.
                ' By the time Q4 data is reported, the source has recorded Q1, Q2, Q3, and Q4 electric output.
                If grossAnnualElectricOutput.HasValue Then
                    annualEnergySold_Text = grossAnnualElectricOutput.ToString
                End If

                Dim annualPotentialElectricOutput_PreviousQ4 As Decimal? = Nothing
                ' Last year's Q4 value is used only to check the user's value or to replace it.
                okay = okay And LoadAnnualPotentialElectricOutputFromPreviousQ4(mp, usp, lastDateInQuarter, history, annualPotentialElectricOutput_PreviousQ4)
                If annualPotentialElectricOutput_PreviousQ4.HasValue Then
                    Dim valThisYear As Decimal
                    ' A parseable user value that differs from last year's only raises a warning.
                    ' Unparseable text, including the placeholder, is replaced with last year's
                    ' value.
                    If Decimal.TryParse(annualPotentialElectricOutput_Text, valThisYear) Then
                        If valThisYear <> annualPotentialElectricOutput_PreviousQ4 Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Low, "BEM-1193", String.Format("Subpart TTTT Potential Electric Output changed: last year = {0} MWh, this year {1}", annualPotentialElectricOutput_PreviousQ4, valThisYear))
                        End If
                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Low, "BEM-1194", String.Format("Subpart TTTT Potential Electric Output value from user is invalid; will use value from previous Q4 ({0} MWh)", annualPotentialElectricOutput_PreviousQ4.ToString))
                        annualPotentialElectricOutput_Text = annualPotentialElectricOutput_PreviousQ4.ToString
                    End If
                End If

            End If

            ' Post the Q4 data for the unit/stack.
            Dim q4Data As New NSPS4TFourthQuarterData
            q4Data.AnnualEnergySold = annualEnergySold_Text
            q4Data.AnnualEnergySoldTypeCode = summaryData.ElectricalLoadCode
            q4Data.AnnualPotentialElectricOutput = annualPotentialElectricOutput_Text
            ' Rounding happens before the IsNumeric checks and leaves non-numeric text untouched.
            RoundAnnualValues(q4Data)
            ' A non-numeric energy value is only a notice, while a non-numeric potential output
            ' below is critical.
            If Not IsNumeric(q4Data.AnnualEnergySold) Then
                Dim reasonMsg As String = ""
                If Not String.IsNullOrEmpty(q4Data.AnnualEnergySold) Then
                    reasonMsg = String.Format(" Search for '{0}' in the XML file.", q4Data.AnnualEnergySold)
                End If
                MessageRaising.RaiseMessage(SeverityLevel.Notice, UserDisplayLevel.Medium, "BEM-1146", String.Format("Cannot determine Subpart TTTT {1} annual electric output for unit {0}. Fill in this information in the XML file.{2}", usp.ID_, summaryData.ElectricalLoadCode.ToString, reasonMsg))
            End If
            If Not IsNumeric(q4Data.AnnualPotentialElectricOutput) Then
                Dim reasonMsg As String = ""
                If Not String.IsNullOrEmpty(q4Data.AnnualPotentialElectricOutput) Then
                    reasonMsg = String.Format(" Search for '{0}' in the XML file.", q4Data.AnnualPotentialElectricOutput)
                End If
                MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.Medium, "BEM-1147", String.Format("Subpart TTTT {1} annual potential electric output for unit {0} must be provided. Fill in this information in the XML file.{2}", usp.ID_, summaryData.ElectricalLoadCode.ToString, reasonMsg))
            End If
            ' Replaces any Q4 data already on the summary record.
            summaryData.NSPS4TFourthQuarterData = q4Data


            Return okay
        End Function

        ''' <summary>
        ''' Sums this unit's EnergyOutputMWh over months 1 to 12 of anyDateInQuarter's year that are
        ''' in the dictionary. Missing months are skipped, and a record without energy adds 0; e.g.
        ''' three months of 1,000, 1,200 and 900 give 3,100. The result stays Nothing only when no
        ''' month is found, and the method always returns True.
        ''' </summary>
        Private Shared Function CalculateGrossAnnualElectricOutput( _
            ByVal usp As IUnitStackPipe, _
            ByVal anyDateInQuarter As Date, _
            ByVal customMonthlyTTTTData_History As MonthlyDictionary(Of LantarelNSPS4TMonthlyData), _
            ByRef annualPotentialElectricOutput As Decimal? _
        ) As Boolean
            Const funcName As String = "CalculateGrossAnnualElectricOutput"

            Dim okay As Boolean = True
            Dim monthlyData As LantarelNSPS4TMonthlyData = Nothing

            annualPotentialElectricOutput = Nothing

            ' Annual electric output = Q1 + Q2 + Q3 + Q4. Add the values.
            For month As Integer = 1 To 12
                Dim dt = New Date(anyDateInQuarter.Year, month, 1)
                If customMonthlyTTTTData_History.TryGetValue(usp.ID_, dt, monthlyData) Then
                    annualPotentialElectricOutput = annualPotentialElectricOutput.GetValueOrDefault + monthlyData.EnergyOutputMWh.GetValueOrDefault
                End If
            Next

            Return okay
        End Function

        ''' <summary>
        ''' Reads the Q4 data saved one year before anyDateInQuarter and parses its potential
        ''' output. A missing record or unparseable text leaves the result Nothing, and the method
        ''' always returns True.
        ''' </summary>
        Private Shared Function LoadAnnualPotentialElectricOutputFromPreviousQ4( _
            ByVal mp As MonitoringPlan, _
            ByVal usp As IUnitStackPipe, _
            ByVal anyDateInQuarter As Date, _
            ByVal history As HistoryData, _
            ByRef annualPotentialElectricOutput As Decimal? _
            ) As Boolean
            Dim q4Data As NSPS4TFourthQuarterData = Nothing
            annualPotentialElectricOutput = Nothing

            q4Data = history.Loader.LoadTTTTQ4Data(mp.ORISCode_, usp.ID_, anyDateInQuarter.AddYears(-1))

            Dim val As Decimal
            If Not q4Data Is Nothing Then
                If Decimal.TryParse(q4Data.AnnualPotentialElectricOutput, val) Then
                    annualPotentialElectricOutput = val
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Rounds both Q4 text values to whole numbers when they parse as Decimal. Math.Round on a
        ''' Decimal rounds halves to even, so 1234.5 becomes 1234 and 1235.5 becomes 1236. Text that
        ''' does not parse, such as the placeholder, is kept.
        ''' </summary>
        Private Shared Sub RoundAnnualValues(ByVal q4Data As NSPS4TFourthQuarterData)
            ' BEM **MUST ROUND** XML VALUES FOR XSD RESTRICTIONS
            ' Rule for rounding for this project: Round to 0 dec places, export as int.

            Dim val As Decimal
            Dim valText As String

            ' Round AnnualEnergySold
            If Decimal.TryParse(q4Data.AnnualEnergySold, val) Then
                val = Math.Round(val)
                valText = val.ToString
                ' Writes the value back only when the text actually changes.
                If String.CompareOrdinal(q4Data.AnnualEnergySold, valText) <> 0 Then
                    q4Data.AnnualEnergySold = valText
                End If
            End If

            ' Round AnnualPotentialElectricOutput
            If Decimal.TryParse(q4Data.AnnualPotentialElectricOutput, val) Then
                val = Math.Round(val)
                valText = val.ToString
                If String.CompareOrdinal(q4Data.AnnualPotentialElectricOutput, valText) <> 0 Then
                    q4Data.AnnualPotentialElectricOutput = valText
                End If
            End If
        End Sub
#End Region


#Region "Data prep elements for Subpart TTTT"
        ''' <summary>
        ''' Bundles the hourly-array keys and arrays for one unit/stack. Setup must be called first.
        ''' Step 1 then calls InitDPAs, fills the arrays and calls SaveNewReportDPAs, while step 2
        ''' only reads what Setup loaded.
        ''' </summary>
        Friend Class ReportKeysAndDPAs
            Public Sub New()
            End Sub

            ''' <summary>
            ''' A default property, so tttt(i) is the same as tttt.IsOpHour(i); an hour counts as an
            ''' op hour only when its op time is above zero.
            ''' </summary>
            Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
                Get
                    Return Me.dpaUnitTime.GetValue_Decimal(index).Value > 0
                End Get
            End Property

            Public keyUnitTime As String
            Public keyUnitLoadMW As String
            Public keyTTTTCO2MassRateTonPerHr As String
            Public keyTTTTMWh As String
            Public keyTTTTCO2MassKg As String

            Public dpaUnitTime As IDPANumeric
            Public dpaUnitLoadMW As IDPANumeric
            Public dpaTTTTCO2MassRateTonPerHr As IDPANumeric
            Public dpaTTTTCO2MassKg As IDPANumeric
            Public dpaTTTTMWh As IDPANumeric

            ''' <summary>
            ''' The dictionary passed to Setup, kept so that SaveNewReportDPAs adds the new arrays
            ''' to the same report data.
            ''' </summary>
            Private mReportHourlyData As DPADictionary

            Public Function Setup( _
                ByVal breezeHourlyConfigRecords As BreezeHourlyConfigDictionary, _
                ByVal mp As MonitoringPlan, _
                ByVal usp As IUnitStackPipe, _
                ByVal firstDateInQuarter As Date, _
                ByVal reportHourlyData As DPADictionary, _
                ByVal stepNumber As KDStepTTTT _
            ) As Boolean
                Dim okay As Boolean = True

                Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

                mReportHourlyData = reportHourlyData

                ' Note: TTTT_Date == compliance start date
                '       TTTT_Constant == "Is unit/stack subject to Subpart TTTT?"
                '       "Is unit/stack subject to Subpart TTTT during this quarter" == (TTTT_Constant=1) and (TTTT_Date <= lastDateInQuarter)

                Dim hourlyConfigRecord As BreezeHourlyConfigRecord = Nothing


                ' Keys are built from the ORIS code, unit ID and parameter, so each unit has its
                ' own arrays.
                keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
                keyUnitLoadMW = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Load, Nothing)
                keyTTTTCO2MassRateTonPerHr = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.TTTT_CO2MassRateTonPerHr, Nothing)
                keyTTTTCO2MassKg = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.TTTT_CO2MassKg, Nothing)
                keyTTTTMWh = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.TTTT_MWh, Nothing)

                dpaUnitTime = CType(reportHourlyData.ItemOrNothing(keyUnitTime), IDPANumeric)
                ' Missing op time fails Setup, but the other arrays are still looked up before
                ' False is returned. When every op-time value is null or zero, Setup returns True
                ' at once without loading the other arrays, and callers then exit on
                ' IsAnyValueNonZero before using them.
                If dpaUnitTime Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Exception, "BEM-1112", "Unit/stack op time data is missing. Can't prepare Subpart TTTT CO2 mass emission data.", "Key=" & keyUnitTime)
                    okay = False
                ElseIf (dpaUnitTime.AreAllValuesNullOrZero) Then
                    ' No data to prepare this quarter
                    Return okay
                End If

                dpaUnitLoadMW = CType(reportHourlyData.ItemOrNothing(keyUnitLoadMW), IDPANumeric)
                dpaTTTTCO2MassRateTonPerHr = CType(reportHourlyData.ItemOrNothing(keyTTTTCO2MassRateTonPerHr), IDPANumeric)
                dpaTTTTCO2MassKg = CType(reportHourlyData.ItemOrNothing(keyTTTTCO2MassKg), IDPANumeric)
                dpaTTTTMWh = CType(reportHourlyData.ItemOrNothing(keyTTTTMWh), IDPANumeric)


                ' Step 1 needs the CO2 rate and requires that the output arrays do not exist yet,
                ' so the hourly step cannot add them twice; step 2 skips these checks.
                If stepNumber = KDStepTTTT.Step1_HourlyDataPrep Then
                    If dpaTTTTCO2MassRateTonPerHr Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Exception, "BEM-1113", "Subpart TTTT CO2 mass emission rate data is missing. Can't prepare Subpart TTTT data.", "Key=" & keyTTTTCO2MassRateTonPerHr)
                        okay = False
                    End If
                    If Not dpaTTTTCO2MassKg Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Exception, "BEM-1114", "Subpart TTTT CO2 mass emission data has already been prepared.", "Key=" & keyTTTTCO2MassKg)
                        okay = False
                    End If
                    If Not dpaTTTTMWh Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Exception, "BEM-1115", "Subpart TTTT MWh data has already been prepared.", "Key=" & keyTTTTMWh)
                        okay = False
                    End If
                End If

                Return okay
            End Function

            Public Sub InitDPAs()
                ' Zero rounding digits make RoundAllValues round CO2 kg to whole numbers; the MWh
                ' array gets no rounding setting here.
                dpaTTTTCO2MassKg = New DPANumeric(Of TermiteDecimal)("[BEM-1116]", dpaUnitTime.BeginDate, keyTTTTCO2MassKg)
                dpaTTTTCO2MassKg.RoundingDigits = 0

                dpaTTTTMWh = New DPANumeric(Of TermiteDecimal)("[BEM-1117]", dpaUnitTime.BeginDate, keyTTTTMWh)
            End Sub

            ''' <summary>
            ''' Adds only arrays that exist; in step 1 both were created by InitDPAs, keyed as in
            ''' Setup.
            ''' </summary>
            Public Sub SaveNewReportDPAs()
                If Not dpaTTTTCO2MassKg Is Nothing Then
                    mReportHourlyData.Add(dpaTTTTCO2MassKg.Key, dpaTTTTCO2MassKg)
                End If
                If Not dpaTTTTMWh Is Nothing Then
                    mReportHourlyData.Add(dpaTTTTMWh.Key, dpaTTTTMWh)
                End If
            End Sub
        End Class
#End Region

    End Class
End Namespace
