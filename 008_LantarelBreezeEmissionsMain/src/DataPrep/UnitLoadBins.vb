' Builds each unit-stack-pipe's hourly load bin series for the quarter and adds it to the reported
' dictionary under the Unit_LoadBin key. GetKeysAndDPAs looks up the reported operating time and
' load series and the raw op bin series, and checks which of them must or must not exist for the
' unit's kind. Load-based units and pipes get a bin per operating hour from the hourly load and
' the quarter's maximum load, through a ten-bin delegate or, for common pipes, a twenty-bin one.
' Units with an LME method instead get the raw op bin series cloned under the reported key and
' range-checked by EvaluateReportData.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
    Public Class UnitLoadBins

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Maps a maximum load and an hourly load to a bin number; CalculateBin and CalculateBin20
        ''' both match it so PrepareData can pick one per unit-stack-pipe.
        ''' </summary>
        Private Delegate Function BinCalculation(ByVal maxLoad As Decimal, ByVal hourlyLoad As Decimal) As Integer

        ''' <summary>
        ''' Processes every unit-stack-pipe in the plan and returns False if any check, hour or
        ''' evaluation failed. A unit-stack-pipe that is not load-based, not a pipe and not LME gets
        ''' no load bin series.
        ''' </summary>
        Public Shared Function PrepareData(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean
            Dim success As Boolean = True

            ' Declare generic NSP/USP variables
            Dim reportUnitOpTimeDPA As IDPANumeric = Nothing
            Dim reportUnitLoadDPA As IDPANumeric = Nothing
            Dim rawUnitOpBinsDPA As IDPANumeric = Nothing
            Dim reportKey As String = Nothing

            ' Loop through all unit-stack-pipes and prepare unit load bins
            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

                ' A failed check skips this unit-stack-pipe and marks the result failed, but the
                ' loop goes on. Passing also guarantees reportUnitOpTimeDPA is not Nothing in the
                ' branches below.
                If GetKeysAndDPAs(mp.ORISCode_, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, _
                   reportUnitOpTimeDPA, reportUnitLoadDPA, rawUnitOpBinsDPA, reportKey) Then

                    ' Load-based units and pipes are binned here. Otherwise an LME method on the
                    ' operating time series' first or last date selects the raw op bin branch. The
                    ' new series is added even when some hours failed.
                    If (usp.IsLoadBased_) OrElse (UnitStackPipeIDFunctions.IsPipeID(usp.ID_)) Then

                        ' Declare DPAs
                        Dim reportLoadBinsDPA As IDPANumeric = New DPANumeric(Of TermiteDecimal)("[BEM-0019]", firstDateInQuarter, reportKey)

                        ' Get a data collection that we'll use to get the max load value for the current quarter
                        Dim mlData As DPA(Of MonitoringLoadData) = usp.GetMonitoringLoadDPAForQuarter_(reportLoadBinsDPA.BeginDate)

                        ' Create the appopriate binning delegate function
                        Dim binCalc As BinCalculation
                        ' Common pipes use 5% steps (20 bins); all other load-based units and
                        ' pipes use 10% steps (10 bins).
                        If UnitStackPipeIDFunctions.IsCommonPipeID(usp.ID_) Then
                            binCalc = AddressOf UnitLoadBins.CalculateBin20
                        Else
                            binCalc = AddressOf UnitLoadBins.CalculateBin
                        End If

                        ' Loop through each potential hour
                        For hourIndex As Integer = 0 To reportLoadBinsDPA.Count - 1

                            ' Determine if the unit is operating
                            If reportUnitOpTimeDPA.GetValue_Decimal(hourIndex).ValueOrZero > 0 Then

                                ' Get the max load value from the load DPA for this hour
                                Dim maxLoadInRange As TermiteDecimal = TermiteDecimal.Null
                                ' Only operating hours get a bin, and a null operating time counts
                                ' as zero. The load series is read at the same hour index as the
                                ' new series, so both are expected to start at the quarter's first
                                ' hour. An hour with no load record leaves the maximum null.
                                Dim loadData As MonitoringLoadData = mlData.GetValue(hourIndex)
                                If loadData IsNot Nothing Then
                                    maxLoadInRange = loadData.MaximumLoadValue_.GetValueOrDefault
                                End If

                                ' Make sure we searched within a valid range
                                If maxLoadInRange.IsNullOrZero Then
                                    ' A null or zero maximum is rejected because the bin functions
                                    ' divide by it. No bin is set for that hour; later hours are
                                    ' still processed, but the result is False.
                                    MessageRaising.RaiseMessage(SeverityLevel.Critical, "BEM-0020", _
                                     "Unit is online, but no max load is defined for this hour. Can't determine op bin.", _
                                     New String() {"USPID=" & usp.ID_, "TStamp=" & reportUnitOpTimeDPA.TimestampForIndex(hourIndex).ToString})
                                    success = False

                                Else
                                    ' Get the current hourly load value
                                    Dim hourLoad As Decimal
                                    Dim rawValue As TermiteDecimal = reportUnitLoadDPA.GetValue_Decimal(hourIndex)
                                    If rawValue.IsNull Then
                                        ' A missing hourly load is treated as running at maximum
                                        ' load; with maxLoad 250 it gives 100%, so bin 10, or bin
                                        ' 20 for a common pipe.
                                        hourLoad = maxLoadInRange.ValueOrZero
                                    Else
                                        hourLoad = rawValue.Value
                                    End If

                                    ' Set the new value into the data array
                                    reportLoadBinsDPA.SetValue(hourIndex, CDec(binCalc(maxLoadInRange.ValueOrZero, hourLoad)))

                                End If

                            End If

                        Next hourIndex

                        ' Set the result DPA into the DPA collection
                        reportHourlyData.Add(reportLoadBinsDPA.Key, reportLoadBinsDPA)

                    ElseIf (usp.IsMonMethodDefined_(MonMethodCategory.LME, reportUnitOpTimeDPA.BeginDate)) _
                      OrElse (usp.IsMonMethodDefined_(MonMethodCategory.LME, reportUnitOpTimeDPA.EndDate)) Then

                        ' Copy the raw op bin data into the report data
                        Dim reportOpBinsDPA As IDPANumeric = CType(rawUnitOpBinsDPA.Clone(reportKey), IDPANumeric)

                        ' Set the result DPA into the DPA collection
                        reportHourlyData.Add(reportOpBinsDPA.Key, reportOpBinsDPA)

                        ' Evaluate the data
                        success = success And EvaluateReportData(reportOpBinsDPA, usp)

                    End If

                Else
                    ' GetKeysAndDPAs has already raised the messages explaining the failure, so
                    ' none is raised here.
                    success = False

                End If

            Next

            Return success

        End Function

        ''' <summary>
        ''' Assembles the four keys, returns the looked-up series through the ByRef arguments and
        ''' checks them. Every problem is reported, not just the first, and any one makes it return
        ''' False. Load-based units and pipes need reported load and no raw op bins, LME units need
        ''' the reverse, and all others must have neither.
        ''' </summary>
        Private Shared Function GetKeysAndDPAs(ByVal oris As Integer, _
                                               ByVal usp As IUnitStackPipe, _
                                               ByVal firstDateInQuarter As Date, _
                                               ByVal rawHourlyData As DPADictionary, _
                                               ByVal reportHourlyData As DPADictionary, _
                                               ByRef reportUnitOpTimeDPA As IDPANumeric, _
                                               ByRef reportUnitLoadDPA As IDPANumeric, _
                                               ByRef rawOpBinsDPA As IDPANumeric, _
                                               ByRef reportKey As String) As Boolean

            Dim success As Boolean = True

            ' Reported and raw unit keys
            Dim reportUnitOpTimeKey As String = ReportedHourlyData.AssembleKey(oris, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
            Dim reportUnitLoadKey As String = ReportedHourlyData.AssembleKey(oris, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Load, Nothing)
            Dim rawUnitOpBinKey As String = HourlyParameterFunctions.AssembleItemName(oris, usp.ID_, BreezeHourlyParameterEnum.Unit_OpBin, Nothing)
            reportKey = ReportedHourlyData.AssembleKey(oris, usp.ID_, ReportedHourlyDataParameterEnum.Unit_LoadBin, Nothing)

            ' Find reported and raw DPAs
            reportUnitOpTimeDPA = CType(reportHourlyData.ItemOrNothing(reportUnitOpTimeKey), IDPANumeric)
            reportUnitLoadDPA = CType(reportHourlyData.ItemOrNothing(reportUnitLoadKey), IDPANumeric)
            rawOpBinsDPA = CType(rawHourlyData.ItemOrNothing(rawUnitOpBinKey), IDPANumeric)
            Dim reportLoadBinsDPA As IDPA = reportHourlyData.ItemOrNothing(reportKey)

            ' Error if the raw op time data doesn't exist
            If reportUnitOpTimeDPA Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0021", "Unit operating time data does not exist.", _
                     New String() {"Key=" & reportUnitOpTimeKey})
                success = False
            End If

            ' If load-based or pipe, make sure that report unit load data exists but raw op bin data does not
            If (usp.IsLoadBased_) OrElse (UnitStackPipeIDFunctions.IsPipeID(usp.ID_)) Then
                If reportUnitLoadDPA Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0022", "Unit load data does not exist.", _
                         New String() {"Key=" & reportUnitLoadKey})
                    success = False
                End If

                If rawOpBinsDPA IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0023", "Unit op bin data exists.", _
                         New String() {"Key=" & rawUnitOpBinKey})
                    success = False
                End If

            ElseIf reportUnitOpTimeDPA Is Nothing Then
                ' Missing operating time data was already reported above, so the LME check cannot run.

                ' If LM, make sure that raw unit op bin data DOES exist and report unit load data does not
            ElseIf (usp.IsMonMethodDefined_(MonMethodCategory.LME, reportUnitOpTimeDPA.BeginDate)) _
                  OrElse (usp.IsMonMethodDefined_(MonMethodCategory.LME, reportUnitOpTimeDPA.EndDate)) Then
                ' LME is checked only at the first and last date of the operating time series.
                If reportUnitLoadDPA IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0024", "Unit load data exists.", _
                         New String() {"Key=" & reportUnitLoadKey})
                    success = False
                End If

                If rawOpBinsDPA Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0025", "Unit op bin data does not exist.", _
                         New String() {"Key=" & rawUnitOpBinKey})
                    success = False
                End If

            Else
                ' Make sure that neither monitoring data or raw data exists
                If reportUnitLoadDPA IsNot Nothing Then
                    ' Units that are not load-based, not a pipe and not LME must have neither load
                    ' data nor op bin data.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0026", "Unit load data exists.", _
                         New String() {"Key=" & reportUnitLoadKey})
                    success = False
                End If

                If rawOpBinsDPA IsNot Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0027", "Unit op bin data exists.", _
                         New String() {"Key=" & rawUnitOpBinKey})
                    success = False
                End If

            End If

            ' Check if the results already exist
            If reportLoadBinsDPA IsNot Nothing Then
                ' Fails when a load bin series is already in the reported dictionary under
                ' reportKey.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0028", "Unit op bin data has already been prepared.", _
                     New String() {"Key=" & reportKey})
                success = False
            End If

            Return success

        End Function


        ''' <summary>
        ''' Returns bin 1 to 10 for the load as a percentage of maxLoad in 10% steps, upper bound
        ''' inclusive. For example, 130 of 250 is 52%, which gives bin 6. Exactly 10% is bin 1, zero
        ''' or negative load is bin 1, and anything over 90%, including above 100%, is bin 10.
        ''' maxLoad must not be zero.
        ''' </summary>
        Private Shared Function CalculateBin(ByVal maxLoad As Decimal, ByVal hourlyLoad As Decimal) As Integer

            ' Get the percent load value
            Dim loadPercent As Decimal = hourlyLoad / maxLoad * 100

            If loadPercent <= 10 Then : Return 1
            ElseIf loadPercent <= 20 Then : Return 2
            ElseIf loadPercent <= 30 Then : Return 3
            ElseIf loadPercent <= 40 Then : Return 4
            ElseIf loadPercent <= 50 Then : Return 5
            ElseIf loadPercent <= 60 Then : Return 6
            ElseIf loadPercent <= 70 Then : Return 7
            ElseIf loadPercent <= 80 Then : Return 8
            ElseIf loadPercent <= 90 Then : Return 9
            Else : Return 10
            End If

        End Function


        ''' <summary>
        ''' Same as CalculateBin with 5% steps and 20 bins: 130 of 250 (52%) gives bin 11, exactly
        ''' 50% gives bin 10, and above 95% gives bin 20.
        ''' </summary>
        Private Shared Function CalculateBin20(ByVal maxLoad As Decimal, ByVal hourlyLoad As Decimal) As Integer

            ' Get the percent load value
            Dim loadPercent As Decimal = hourlyLoad / maxLoad * 100

            If loadPercent <= 5 Then : Return 1
            ElseIf loadPercent <= 10 Then : Return 2
            ElseIf loadPercent <= 15 Then : Return 3
            ElseIf loadPercent <= 20 Then : Return 4
            ElseIf loadPercent <= 25 Then : Return 5
            ElseIf loadPercent <= 30 Then : Return 6
            ElseIf loadPercent <= 35 Then : Return 7
            ElseIf loadPercent <= 40 Then : Return 8
            ElseIf loadPercent <= 45 Then : Return 9
            ElseIf loadPercent <= 50 Then : Return 10

            ElseIf loadPercent <= 55 Then : Return 11
            ElseIf loadPercent <= 60 Then : Return 12
            ElseIf loadPercent <= 65 Then : Return 13
            ElseIf loadPercent <= 70 Then : Return 14
            ElseIf loadPercent <= 75 Then : Return 15
            ElseIf loadPercent <= 80 Then : Return 16
            ElseIf loadPercent <= 85 Then : Return 17
            ElseIf loadPercent <= 90 Then : Return 18
            ElseIf loadPercent <= 95 Then : Return 19
            Else : Return 20
            End If

        End Function


        ''' <summary>
        ''' Range-checks an op bin series: non-null values must lie between minVal and 10 inclusive,
        ''' and null hours are not counted. Returns True only when no hour is out of range;
        ''' otherwise it raises one warning with the count and the first bad timestamp.
        ''' </summary>
        Private Shared Function EvaluateReportData(ByVal reportDPA As IDPANumeric, ByVal usp As IUnitStackPipe) As Boolean

            Dim minVal As Integer
            Dim maxVal As Integer = 10
            ' Load-based units must use bins 1 to 10; other units may also use 0.
            If usp.IsLoadBased_ Then : minVal = 1
            Else : minVal = 0
            End If

            Dim invalidHours As Integer
            Dim firstProblemTStamp As Date
            For i As Integer = 0 To reportDPA.Count - 1

                ' Check for a good value
                Dim rawVal As TermiteDecimal = reportDPA.GetValue_Decimal(i)
                If (Not rawVal.IsNull) Then
                    If rawVal.Value < minVal OrElse rawVal.Value > maxVal Then
                        invalidHours += 1
                        ' Only the first bad hour's timestamp is kept for the message; it is read
                        ' only when invalidHours > 0.
                        If invalidHours = 1 Then
                            firstProblemTStamp = reportDPA.TimestampForIndex(i)
                        End If
                    End If
                End If
            Next

            If invalidHours > 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0029", _
                    String.Format("Unit load bin values are bad for {0} hours. Hourly values must be between {1} and {2}. First problem at {3}.", _
                                  invalidHours, minVal, maxVal, firstProblemTStamp.ToString), _
                    New String() {"Key=" & reportDPA.Key})
            End If

            Return (invalidHours = 0)

        End Function

    End Class
End Namespace
