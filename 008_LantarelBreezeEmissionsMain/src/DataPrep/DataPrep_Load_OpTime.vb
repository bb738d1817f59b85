Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain.DataPrep

''' <summary>
''' Prepare Unit Op-Time data for passing on to other modules
''' </summary>
Public Class UnitOpTime
#Region " Module Level Declarations "
    Private Const cRoundingDigits_OpTime As Integer = 2
#End Region

#Region " Constructor "
    Private Sub New()
    End Sub
#End Region

#Region " Public Functions and Subroutines "

    ''' <summary>
    ''' Prepare Unit Op-Time data for passing on to other modules
    ''' </summary>
    ''' <param name="mp">Monitoring plan for quarter</param>
    ''' <param name="firstDateInQuarter">First date in the quarter</param>
    ''' <param name="rawHourlyData">Hourly data loaded from the xml data file</param>
    ''' <param name="reportHourlyData">Dpa dictionary to hold hourly data for passing to other modules</param>
    ''' <param name="isOperatingQuarter">Is this an operating quarter (at least one hourly value > 0)</param>
    ''' <returns>True if data successfully prepared, false if any error</returns>
    Public Shared Function PrepareData(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal firstDateInQuarter As DateTime, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, ByRef isOperatingQuarter As Boolean) As Boolean

        Dim success As Boolean = True

        Dim rawDPA As IDPANumeric = Nothing
        Dim reportKey As String = Nothing
        Dim reportDpa As IDPANumeric

        Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        ' This is the only reset. EvaluateReportData only ever sets it to True, so one positive
        ' hour in any unit makes the quarter operating.
        isOperatingQuarter = False

        For Each usp As XmlMonPlan.IUnitStackPipe In mp.UnitsStacksPipes_
            If GetKeysAndDPAs(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, rawDPA, reportKey) Then

                'Clone the source DPA to target, then round off the target
                reportDpa = rawDPA.Clone(reportKey)
                ' Rounding to 2 digits happens before the MDPSTART zeroing and before the 0 to 1
                ' range check. So 1.004 is stored as 1.00 and passes, while 1.006 becomes 1.01 and
                ' fails.
                reportDpa.RoundingDigits = cRoundingDigits_OpTime
                reportDpa.RoundAllValues()
                ' Added before evaluation, so a DPA with bad hours is still published. UnitLoad
                ' reads these op-time entries by key, so it must run after this method.
                reportHourlyData.Add(reportDpa.Key, reportDpa)

                'Check {unit}_MDPSTART and set hourly op-time to zero before the earliest MDPSTART date
                Dim earliestMDPStartDate As DateTime = usp.MDPStartDates_.EarliestMDPStartDate
                ' MaxValue means no MDPSTART is defined for this unit/stack/pipe. If no common
                ' stack/pipe supplies one below, the date stays MaxValue. MaxValue is later than
                ' any EndDate, so the next branch zeroes every hour of the quarter.
                If earliestMDPStartDate = DateTime.MaxValue Then
                    'Check if this unit is connected to a Common Stack/Pipe
                    If Not mp.IsSimplex_ AndAlso usp.IsUnit_ Then
                        ' A configuration counts if it is active on either the first or the last
                        ' date of the quarter. A unit linked to a stack for only part of the
                        ' quarter therefore still takes the stack's MDPSTART.
                        For Each usc As UnitStackConfigurationData In mp.UnitStackConfigurationData
                            'Check if this unit is configured with the common pipe/stack
                            If usc.IsConfigurationActive_(firstDateInQuarter) OrElse usc.IsConfigurationActive_(lastDateInQuarter) Then
                                If String.Compare(usc.UnitID, usp.ID_, True) = 0 Then
                                    'Found the right UnitStackConfigurationData record, now check the pipe's mdpstart
                                    Dim pipeMdpStartDate As DateTime = mp.FindStackPipe_(usc.StackPipeID).MDPStartDates_.EarliestMDPStartDate
                                    ' If several configurations match, the earliest stack/pipe
                                    ' MDPSTART is kept.
                                    If earliestMDPStartDate > pipeMdpStartDate Then
                                        earliestMDPStartDate = pipeMdpStartDate
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' An MDPSTART on or before the first date of the quarter falls through both
                ' branches and leaves every hour untouched.
                If earliestMDPStartDate > reportDpa.EndDate Then
                    'Earliest MDPStart occurs in the next quarter
                    'Set all data to zero
                    reportDpa.SetAllValues(0, False)

                    MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Yes, "BEM-0001", _
                    String.Format("The earliest MDPSTART date defined in the {0} configuration table is {1}. However, this quarter starts on {2}. {0} will not report any hourly data for this quarter for unit '{3}'.", _
                    My.Application.Info.ProductName, _
                    earliestMDPStartDate.ToString(), _
                    firstDateInQuarter.ToString(), _
                    usp.ID_))

                ElseIf earliestMDPStartDate > firstDateInQuarter Then
                    'Monitoring equipment started after start of quarter and there is data to be zeroed

                    'Set Unit Op-Time values in operating hours prior to the MDPSTART hour of most recent configuration to zero
                    Dim hoursAffected As Integer = 0
                    For i As Integer = 0 To reportDpa.Count - 1
                        ' The strict comparison keeps the MDPSTART hour itself.
                        If reportDpa.TimestampForIndex(i) < earliestMDPStartDate Then
                            Dim td As TermiteDecimal = reportDPA.GetValue_Decimal(i)
                            ' Only positive hours are zeroed and counted. A missing or negative
                            ' value before MDPSTART is left in place and still reaches the range
                            ' check below.
                            If td.ValueOrZero > 0 Then
                                reportDpa.SetValue(i, 0)
                                hoursAffected += 1
                            End If
                        End If
                    Next

                    If hoursAffected > 0 Then
                        MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Yes, "BEM-0002", _
                        String.Format("The earliest MDPSTART date defined in the {0} configuration table is {1}. {0} will not report any hourly data prior to this date.", _
                        My.Application.Info.ProductName, _
                        earliestMDPStartDate.ToString), _
                        New String() {"HoursAffected=" & hoursAffected})
                    End If
                End If

                'Calculate the total hours and hours of operation
                Dim totalHours As Decimal = 0
                Dim operatingHours As Integer = 0
                ' Example: hours of 0.25, 1.00 and 0.50 give 3 clock hours and 1.75 operating
                ' hours. Out-of-range values are summed too, because evaluation comes later.
                For i As Integer = 0 To reportDpa.Count - 1
                    Dim td As TermiteDecimal = reportDPA.GetValue_Decimal(i)
                    If td.ValueOrZero > 0 Then
                        totalHours += td.ValueOrZero
                        operatingHours += 1
                    End If
                Next
                MessageRaising.RaiseMessage(SeverityLevel.Benign, UserDisplayLevel.Yes, "BEM-0325", _
                        String.Format("Unit '{0}' operated during {1} clock hours ({2:0.00} operating hours).", _
                        usp.ID_, operatingHours, totalHours))

                ' And rather than AndAlso, so every unit is still evaluated, warned about and able
                ' to set isOperatingQuarter after an earlier failure.
                success = success And EvaluateReportData(reportDpa, isOperatingQuarter)
            Else
                ' A failed unit does not stop the loop; the remaining units are still prepared.
                success = False
            End If
        Next

        Return success
    End Function

#End Region

#Region " Private Functions and Subroutines "

    ''' <summary>
    ''' For a given unit/stack/pipe, find the source and target dictionary key and the source HourlyData object
    ''' </summary>
    ''' <param name="mp">The monitoring plan, needed if we have a common stack/pipe, so check the units it's connected to</param>
    ''' <param name="usp">Return key for this unit/stack/pipe</param>
    ''' <param name="firstDateInQuarter">First date in quarter, to aid in identifying Common Stack/Pipe units</param>
    ''' <param name="rawHourlyData">Raw/original hourly data read from the data xml file</param>
    ''' <param name="reportHourlyData">Hourly dataset to be reported to downstream calculation modules</param>
    ''' <param name="rawDPA">The object to hold the source hourly data values for the unit/stack/pipe</param>
    ''' <param name="reportKey">The output dictionary key for the unit/stack/pipe</param>
    ''' <returns>True for success</returns>
    Private Shared Function GetKeysAndDPAs(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, ByVal firstDateInQuarter As DateTime, _
            ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, _
            ByRef rawDPA As IDPANumeric, ByRef reportKey As String) As Boolean

        Dim returnVal As Boolean = True

        ' Multiple stack and pipe IDs are rejected before any key is built, so nothing is added
        ' for them.
        If UnitStackPipeIDFunctions.IsMultipleStackID(usp.ID_) Then
            'multiple stacks was never supported
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0003", _
            "Software is not prepared to handle a multiple stacks.")
            Return False
        End If

        If UnitStackPipeIDFunctions.IsMultiplePipeID(usp.ID_) Then
            'multiple pipes have never been supported
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0814", _
            "Software is not prepared to handle multiple pipes.")
            Return False
        End If

        Dim rawKey As String = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_Time, Nothing)
        reportKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)

        rawDPA = rawHourlyData.ItemOrNothing(rawKey)
        Dim reportDpa As IDPANumeric = reportHourlyData.ItemOrNothing(reportKey)

        If rawDPA Is Nothing Then
            'adding this message because this might be a legitimate circumstance in the future
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0004", _
            "Unit operating time data does not exist.", _
            New String() {"Key=" & rawKey})
            returnVal = False
        End If
        ' An existing report entry means this key was already prepared. Returning False keeps the
        ' caller from adding a duplicate key. Both checks run, so both messages can be raised for
        ' the same item.
        If reportDpa IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0005", _
            "Unit operating time data has already been prepared.", _
            New String() {"Key=" & reportKey})
            returnVal = False
        End If

        Return returnVal
    End Function

    ''' <summary>
    ''' Check report data to make sure it's useable
    ''' </summary>
    ''' <param name="reportDPA">Data to analyze</param>
    ''' <param name="isOperatingQuarter">Change to True if any values are > 0</param>
    ''' <returns>True for success</returns>
    Private Shared Function EvaluateReportData(ByVal reportDPA As IDPANumeric, ByRef isOperatingQuarter As Boolean) As Boolean

        Dim badValueCount As Integer
        Dim firstBadValueTime As DateTime
        For i As Integer = 0 To reportDPA.Count - 1
            'Missing
            Dim td As TermiteDecimal = reportDPA.GetValue_Decimal(i)
            ' Valid values are 0 to 1 inclusive, and null counts as bad. OrElse keeps Value from
            ' being read on a null.
            If td.IsNull OrElse td.Value < 0 OrElse td.Value > 1 Then
                badValueCount += 1
                If badValueCount = 1 Then firstBadValueTime = reportDPA.TimestampForIndex(i)
            ElseIf td.Value > 0 Then
                isOperatingQuarter = True
            End If
        Next
        If badValueCount > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0006", _
            String.Format("Op-time data is bad for {0} hours. Hourly values must be between 0.00 and 1.00. First problem at {1}.", _
            badValueCount, firstBadValueTime.ToString), _
            New String() {"Key=" & reportDPA.Key})
        End If

        ' Bad hours fail the unit but leave its already published data in place.
        Return (badValueCount = 0)
    End Function

#End Region

End Class


''' <summary>
''' Prepare Load data for passing on to other modules
''' </summary>
Public Class UnitLoad

#Region " Module Level Declarations "
    Private Const cRoundingDigits_UnitLoad As Integer = 0
#End Region

#Region " Constructor "
    Private Sub New()
    End Sub
#End Region

#Region " Public Functions and Subroutines "

    ''' <summary>
    ''' Prepare Unit Load data for passing on to other modules
    ''' </summary>
    ''' <param name="mp">Monitoring plan</param>
    ''' <param name="firstDateInQuarter">Date in the quarter</param>
    ''' <param name="rawHourlyData">Hourly data loaded from the xml data file</param>
    ''' <param name="reportHourlyData">Dpa dictionary to hold hourly data for passing to other modules</param>
    ''' <returns>True for success, false for any problems</returns>
    Public Shared Function PrepareData(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal firstDateInQuarter As DateTime, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean

        Dim success As Boolean = True

        Dim reportOpTimeDPAs As Dictionary(Of String, IDPANumeric) = Nothing
        Dim rawLoadDPAs As Dictionary(Of String, IDPANumeric) = Nothing
        Dim unitKey As String = Nothing
        Dim reportUnitLoadDPA As IDPANumeric = Nothing
        Dim loadOpTimeKey As String = Nothing
        Dim reportLoadOpTimeDPA As IDPANumeric = Nothing

        For Each usp As XmlMonPlan.IUnitStackPipe In mp.UnitsStacksPipes_
            ' Only load-based units and stack/pipe IDs get a load. Other units are skipped without
            ' affecting success.
            If (usp.IsUnit_ AndAlso usp.IsLoadBased_) OrElse UnitStackPipeIDFunctions.IsStackOrPipeID(usp.ID_) Then
                If GetKeysAndDPAs(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, reportOpTimeDPAs, rawLoadDPAs, unitKey, loadOpTimeKey) Then

                    'Get the report Load/Operating Time DPA
                    reportLoadOpTimeDPA = reportHourlyData.ItemOrNothing(loadOpTimeKey)

                    ' A single entry can only come from the direct-load path in GetKeysAndDPAs,
                    ' where the dictionary key is usp.ID_. The common path rejects fewer than two
                    ' units.
                    If rawLoadDPAs.Keys.Count = 1 Then
                        'Single unit, no averaging/unit combining is needed.
                        reportUnitLoadDPA = rawLoadDPAs(usp.ID_).Clone(unitKey)
                    Else
                        'Multiple units attached to a common pipe/stack
                        Dim unitIDListDPA As DPA(Of List(Of String)) = Nothing
                        ' This key is built from the same arguments as loadOpTimeKey, so it finds
                        ' the same op-time DPA as reportLoadOpTimeDPA. UnitOpTime.PrepareData adds
                        ' that entry, so it has to run before this method.
                        Dim commonPipeStack_OpTimeKey As String = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
                        Dim commonPipeStack_OpTimeDPA As IDPANumeric = Nothing

                        If UnitStackPipeIDFunctions.IsCommonPipeID(usp.ID_) OrElse UnitStackPipeIDFunctions.IsCommonStackID(usp.ID_) Then
                            'Get a DPA object with a list of active units for this stack/pipe, by date, based on active configuration status
                            unitIDListDPA = mp.GetQuarterUnitIDListDPAForStackPipe(usp.ID_, firstDateInQuarter)
                            'Get the Load/Op-time DPA for this common pipe/stack.  It has already been prepared
                            commonPipeStack_OpTimeDPA = reportHourlyData.ItemOrNothing(commonPipeStack_OpTimeKey)
                        End If

                        If unitIDListDPA IsNot Nothing AndAlso commonPipeStack_OpTimeDPA IsNot Nothing Then

                            'This unit is tied to a complex common pipe or stack.
                            'Create a new Dpa for this pipe/stack key
                            reportUnitLoadDPA = New DPANumeric(Of TermiteDecimal)("BEM-0817", firstDateInQuarter, unitKey)

                            'Set all values to 0 (off-line)
                            reportUnitLoadDPA.SetAllValues(0, False)

                            'Loop over each hour in the quarter and get the list of active units, op-time values, and turn on/off status
                            For i As Integer = 0 To reportUnitLoadDPA.Count - 1

                                'Reset the unit-averaged value for this hour
                                Dim averagedLoad As TermiteDecimal = Nothing

                                'If the Common Pipe/Stack was operating this hour
                                If reportLoadOpTimeDPA.GetValue_Decimal(i) > 0 Then

                                    'Go through the list of units connected to this pipe/stack and sum the unit load * unit op-time.  This is just the values for operating units.
                                    Dim curUnitList As List(Of String) = unitIDListDPA.GetValue(i)
                                    If curUnitList IsNot Nothing Then
                                        For Each unit As String In curUnitList
                                            ' ContainsKey guards against units listed for this
                                            ' hour but absent from the quarter's unit list. Units
                                            ' with zero op-time add nothing.
                                            If reportOpTimeDPAs.ContainsKey(unit) AndAlso reportOpTimeDPAs(unit).GetValue_Decimal(i) > 0 Then
                                                ' Op-time-weighted sum over the operating units
                                                ' only. Example: unit A at 100 MW with op-time 1.00
                                                ' and unit B at 60 MW with op-time 0.50 give 100 +
                                                ' 30 = 130. With a stack op-time of 1.00, the stack
                                                ' load is 130.
                                                averagedLoad += (rawLoadDPAs(unit).GetValue_Decimal(i) * reportOpTimeDPAs(unit).GetValue_Decimal(i))
                                            End If
                                        Next

                                        'To calculate the average hourly load, Divide the op-time-weighted value (MWh) by the op-time of the unit-connector. 
                                        'This operation is done with the decimal version of the values, so they are not rounded more than once.
                                        Dim curCommonStackPipeOpTime As TermiteDecimal = commonPipeStack_OpTimeDPA.GetValue_Decimal(i)
                                        If curCommonStackPipeOpTime <> 0 Then
                                            ' Example: one unit at 80 MW with op-time 0.50, on a
                                            ' stack with op-time 0.50, gives 40 / 0.50 = 80.
                                            averagedLoad = averagedLoad / CType(curCommonStackPipeOpTime, Decimal)
                                        Else
                                            'No division by zero, the value is set to null
                                            averagedLoad = TermiteDecimal.Null
                                        End If
                                    End If
                                End If

                                'Round the final value, if non-null
                                If averagedLoad.HasValue Then
                                    ' Math.Round on a Decimal with no MidpointRounding argument
                                    ' rounds halves to even, so 130.5 becomes 130 and 131.5
                                    ' becomes 132.
                                    averagedLoad = Math.Round(averagedLoad.Value, cRoundingDigits_UnitLoad)
                                End If

                                'Set the averaged value in the DPA
                                reportUnitLoadDPA.SetValue(i, averagedLoad)

                            Next i

                        Else
                            success = False
                            ' Skips adding and evaluating this load, so no load is reported for
                            ' this stack/pipe.
                            Continue For
                        End If
                    End If

                    ' Applies to both the single-unit and combined paths; load is kept as whole
                    ' numbers.
                    reportUnitLoadDPA.RoundingDigits = cRoundingDigits_UnitLoad
                    reportUnitLoadDPA.RoundAllValues()
                    reportHourlyData.Add(reportUnitLoadDPA.Key, reportUnitLoadDPA)
                    ' And rather than AndAlso, so missing-load warnings are still raised after an
                    ' earlier failure.
                    success = success And EvaluateReportData(reportUnitLoadDPA, reportLoadOpTimeDPA, usp)
                Else
                    success = False
                End If
            End If
        Next

        Return success
    End Function

#End Region

#Region " Private Functions and Subroutines "

    ''' <summary>
    ''' For a given unit/stack/pipe, find the associated op-time, and target dictionary keys and DPAs
    ''' </summary>
    ''' <param name="mp">The monitoring plan, needed if we have a common stack/pipe, so check the units it's connected to</param>
    ''' <param name="usp">Return key for this unit/stack/pipe</param>
    ''' <param name="firstDateInQuarter">First date in quarter, to aid in identifying Common Stack/Pipe units</param>
    ''' <param name="rawHourlyData">Raw/original hourly data read from the data xml file</param>
    ''' <param name="reportHourlyData">Hourly dataset to be reported to downstream calculation modules</param>
    ''' <param name="reportUnitOpTimeDPAs">The reported op-time data of each unit, by unit ID</param>
    ''' <param name="rawLoadDPAs">The raw load data of each unit, by unit ID</param>
    ''' <param name="reportLoadKey">The output dictionary key for the load of the unit, stack, or pipe</param>
    ''' <param name="reportLoadOpTimeKey">The dictionary key for the op-time of the unit, stack, or pipe</param>
    Private Shared Function GetKeysAndDPAs(ByVal mp As XmlMonPlan.MonitoringPlan, ByVal usp As XmlMonPlan.IUnitStackPipe, ByVal firstDateInQuarter As DateTime, _
            ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, _
            ByRef reportUnitOpTimeDPAs As Dictionary(Of String, IDPANumeric), ByRef rawLoadDPAs As Dictionary(Of String, IDPANumeric), _
            ByRef reportLoadKey As String, ByRef reportLoadOpTimeKey As String) As Boolean
        Dim returnVal As Boolean = True

        Dim unitKeys() As String = Nothing
        Dim unitRawLoadKeys() As String = Nothing
        Dim unitList As New List(Of String)

        reportLoadKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Load, Nothing)
        reportLoadOpTimeKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)

        Dim rawLoadKey As String = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.UNIT_LOAD, Nothing)

        ' A raw load stored under this ID is used as is, even for a common stack/pipe. Units are
        ' combined only when the stack/pipe has no load of its own.
        If rawHourlyData.ContainsKey(rawLoadKey) Then
            'Most common case, UnitStackConnections aren't needed
            unitList.Add(usp.ID_)
        Else
            'Unit or Pipe could be connected to a common stack
            If UnitStackPipeIDFunctions.IsCommonPipeID(usp.ID_) OrElse UnitStackPipeIDFunctions.IsCommonStackID(usp.ID_) Then
                'List of all units connected to this common pipe/stack for the given firstDateInQuarter and lastDateInQuarter
                unitList = mp.UnitIDsForStackPipe_(usp.ID_, firstDateInQuarter, CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter))
                If unitList.Count < 2 Then
                    'Common pipes/stacks require at least 2 units.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0818", _
                    "Common pipes/stacks require more than one unit to be defined in the monitoring plan.")
                    Return False
                End If
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0909", "Cannot find required load keys in raw hourly data.", New String() {"Key=" & rawLoadKey})
                Return False
            End If
        End If

        'Resize and populate the unitKeys() and unitRawLoadKeys() arrays with the source keys for find the loads (for given unit-pipe/stacks)
        System.Array.Resize(unitKeys, unitList.Count)
        reportUnitOpTimeDPAs = New Dictionary(Of String, IDPANumeric)
        System.Array.Resize(unitRawLoadKeys, unitList.Count)
        rawLoadDPAs = New Dictionary(Of String, IDPANumeric)
        For i As Integer = 0 To unitList.Count - 1
            unitKeys(i) = ReportedHourlyData.AssembleKey(mp.ORISCode_, unitList(i), ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
            unitRawLoadKeys(i) = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, unitList(i), BreezeHourlyParameterEnum.UNIT_LOAD, Nothing)
            ' Lookups may return Nothing. They are checked in a separate loop so every missing
            ' unit key is reported in one pass.
            reportUnitOpTimeDPAs.Add(unitList(i), reportHourlyData.ItemOrNothing(unitKeys(i)))
            rawLoadDPAs.Add(unitList(i), rawHourlyData.ItemOrNothing(unitRawLoadKeys(i)))
        Next

        For i As Integer = 0 To unitList.Count - 1
            Dim unitID As String = unitList(i)

            ' Unit op-time comes from the report data, so UnitOpTime.PrepareData has to have run
            ' first for every connected unit.
            If reportUnitOpTimeDPAs(unitID) Is Nothing Then
                'Data validation may have denied the pre-requisite data
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0106", _
                "Unit operating time data does not exist.", _
                New String() {"Key=" & unitKeys(i)})
                returnVal = False
            End If
            If rawLoadDPAs(unitID) Is Nothing Then
                'Data validation may have denied the pre-requisite data
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0009", _
                "Unit load data does not exist.", _
                New String() {"Key=" & unitRawLoadKeys(i)})
                returnVal = False
            End If
        Next

        Dim reportLoadOpTimeDPA As IDPANumeric = reportHourlyData.ItemOrNothing(reportLoadOpTimeKey)
        ' This is the op-time of the unit/stack/pipe itself. PrepareData uses it to pick the
        ' operating hours, and EvaluateReportData uses it to pick the hours to check.
        If reportLoadOpTimeDPA Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0910", _
            "Unit operating time data does not exist.", _
            New String() {"Key= " & reportLoadOpTimeKey})
            returnVal = False
        End If

        Dim reportDpa As IDPANumeric = reportHourlyData.ItemOrNothing(reportLoadKey)

        ' Guards against preparing the same load twice, which would add a duplicate key.
        If reportDpa IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0010", _
            "Unit load data has already been prepared.", _
            New String() {"Key=" & reportLoadKey})
            returnVal = False
        End If

        Return returnVal
    End Function

    ''' <summary>
    ''' Check report data to make sure it's useable
    ''' </summary>
    ''' <param name="reportDPA">Data to analyze</param>
    ''' <param name="usp">The corresponding unit/stack/pipe object, used to evaluate the maximum load value from load range code data</param>
    ''' <returns>True for success</returns>
    Private Shared Function EvaluateReportData(ByVal reportDPA As IDPANumeric, ByVal reportUnitOpTimeDPA As IDPANumeric, ByVal usp As XmlMonPlan.IUnitStackPipe) As Boolean

        Dim missingValueCount, badValueCount As Integer
        Dim firstMissingValueTime, firstBadValueTime As DateTime
        Dim maxLoad As DPA(Of MonitoringLoadData) = usp.GetMonitoringLoadDPAForQuarter_(reportDPA.BeginDate)

        For i As Integer = 0 To reportDPA.Count - 1
            'We only care about the unit's load when it's operating
            If reportUnitOpTimeDPA.GetValue_Decimal(i).IsNullOrZero = False Then
                Dim maxLoadValue As TermiteDecimal = TermiteDecimal.Null
                Dim mld As MonitoringLoadData = maxLoad.GetValue(i)
                If mld IsNot Nothing AndAlso mld.MaximumLoadValue_.HasValue Then
                    maxLoadValue = mld.MaximumLoadValue_.Value
                End If

                ' Hours without a maximum load value are skipped entirely, including the
                ' missing-value check.
                If maxLoadValue.HasValue Then
                    'Missing
                    Dim td As TermiteDecimal = reportDPA.GetValue_Decimal(i)
                    If td.IsNull OrElse td.Value < 0 Then
                        missingValueCount += 1
                        If missingValueCount = 1 Then firstMissingValueTime = reportDPA.TimestampForIndex(i)
                    ElseIf td.Value > maxLoadValue Then
                        ' Over-max hours are reported at Info level and do not fail the data; only
                        ' missing hours make this return False.
                        badValueCount += 1
                        If badValueCount = 1 Then firstBadValueTime = reportDPA.TimestampForIndex(i)
                    End If
                End If
            End If
        Next
        If missingValueCount > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0011", _
            String.Format("Unit load data is bad for {0} hours. Hourly values must be >= 0. First problem at {1}.", _
            missingValueCount, firstMissingValueTime.ToString), _
            New String() {"Key=" & reportDPA.Key})
        End If
        If badValueCount > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BEM-0012", _
            String.Format("Unit load data is over the max load for {0} hours. First problem at {1}.", _
            badValueCount, firstBadValueTime.ToString), _
            New String() {"Key=" & reportDPA.Key})
        End If
        Return (missingValueCount = 0)
    End Function

#End Region

End Class

End Namespace
