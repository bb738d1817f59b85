' Aggregates quarterly emissions XML files into annual greenhouse-gas figures for one plant,
' matched by ORIS code, and one unit/stack/pipe ID. GetECMPSSummaryValues reads year-to-date
' summary values from the fourth-quarter file. GetGHGFuelSummaries and GetGHGCEMSSummary walk the
' hourly records of up to four quarter files and add up CO2, heat input, operating time and
' invalid-data counts into GHGFuelSummaryDictionary and GHGCEMSSummary.
' FindEmissionFileNamesForYear scans a directory and maps quarter numbers to file paths. Both
' hourly walks read the module-level rounding precisions, and file-load or ORIS-mismatch problems
' are reported through RaiseMessage rather than thrown.
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MessageRaising

Public Module Part75XmlImportFunctions
    ''' <summary>
    ''' Decimal places for heat-input totals. Math.Round on Decimal uses banker's rounding by
    ''' default, so at zero places 1234.5 becomes 1234 and 1235.5 becomes 1236.
    ''' </summary>
    Private mHIRound As Integer = 0
    ''' <summary>
    ''' Decimal places for CO2 totals and recalculated CO2 rates. With banker's rounding at one
    ''' place, 2.25 becomes 2.2 and 2.35 becomes 2.4.
    ''' </summary>
    Private mCO2Round As Integer = 1


    ''' <summary>
    ''' This function calculation the part 75 ECMPS Values
    ''' </summary>
    Public Function GetECMPSSummaryValues(ByVal oris As String, ByVal uspID As String, ByVal q4XMLFile As String) As IDictionary(Of SummaryValueParameterCodeType, Nullable(Of Decimal))

        ' Keyed by parameter code; only CO2M, CO2MS and H2MR rows for the requested USP ID are
        ' kept, and each value is that row's year-to-date total, which may itself be null.
        Dim retVal As New Dictionary(Of SummaryValueParameterCodeType, Nullable(Of Decimal))
        Try
            Dim q4Wrapper As New EmissionsWrapper()
            q4Wrapper.ReadFromFile(q4XMLFile, True)
            ' ORIS codes are compared as integers, so "0123" in the file matches "123" passed in;
            ' a non-numeric code on either side, or no parsed data, takes the warning path and
            ' returns Nothing.
            If q4Wrapper.RawEmissions IsNot Nothing AndAlso IsNumeric(q4Wrapper.RawEmissions.ORISCode) _
              AndAlso IsNumeric(oris) AndAlso CInt(q4Wrapper.RawEmissions.ORISCode) = CInt(oris) Then
                For Each summary As SummaryValueData In q4Wrapper.RawEmissions.SummaryValueData
                    If summary.USPID = uspID Then
                        ' The three wanted codes have empty Case bodies, so they drop out of the
                        ' Select and reach the add below; every other code skips to the next row.
                        Select Case summary.ParameterCode
                            Case SummaryValueParameterCodeType.CO2M
                            Case SummaryValueParameterCodeType.CO2MS
                            Case SummaryValueParameterCodeType.H2MR
                            Case Else
                                Continue For
                        End Select
                        ' When several rows share a parameter code, the last one read replaces the
                        ' earlier value and a warning is raised for each repeat.
                        If Not retVal.ContainsKey(summary.ParameterCode) Then
                            retVal.Add(summary.ParameterCode, summary.YearToDateTotal_)
                        Else
                            ' Message codes are the executing assembly's name plus a fixed suffix,
                            ' and each failure path has its own suffix.
                            RaiseMessage(SeverityLevel.WARN, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0064", String.Format("Duplicate summary data found for {0}.", summary.ParameterCode.ToString))
                            retVal(summary.ParameterCode) = summary.YearToDateTotal_
                        End If

                    End If
                Next
                ' A valid file with no matching rows returns an empty dictionary, while an
                ' unreadable or mismatched file returns Nothing, so callers can tell the two
                ' apart.
                Return retVal
            Else
                '   bad file, empty file or other ORIS code
                RaiseMessage(SeverityLevel.WARN, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0063", "Bad ORIS code for XML File.")
                Return Nothing
            End If

        Catch ex As Exception
            ' Any exception while reading or converting, including an ORIS string too large for
            ' CInt, ends here and also returns Nothing.
            RaiseMessage(SeverityLevel.WARN, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0065", ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds per-fuel totals for the year, keyed by the fuel code's string form. It adds
    ''' time-weighted CO2 and heat input, counts hours with invalid fuel-flow or GCV data, and
    ''' recalculates CO2 from heat input and each fuel's Fc factor. The returned dictionary is
    ''' shared across all four quarters, so totals accumulate from quarter 1 through quarter 4.
    ''' </summary>
    Public Function GetGHGFuelSummaries(ByVal oris As String, ByVal uspID As String, ByVal q1XMLFile As String, _
                                 ByVal q2XMLFile As String, ByVal q3XMLFile As String, ByVal q4XMLFile As String) As GHGFuelSummaryDictionary
        Dim fuelSummaryDictionary As New GHGFuelSummaryDictionary

        ' The four file parameters are handled in quarter order through one loop body; a blank or
        ' missing file name only produces warnings for that quarter.
        For quarter As Integer = 1 To 4
            Dim filename As String = ""
            Select Case quarter
                Case 1 : filename = q1XMLFile
                Case 2 : filename = q2XMLFile
                Case 3 : filename = q3XMLFile
                Case 4 : filename = q4XMLFile
            End Select
            ' quarterData stays Nothing when loading throws or the ORIS code does not match; that
            ' quarter then adds nothing to any total.
            Dim quarterData As Emissions = Nothing
            Try
                Dim quarterWrapper As New EmissionsWrapper()
                quarterWrapper.ReadFromFile(filename, True)
                If quarterWrapper.RawEmissions IsNot Nothing AndAlso IsNumeric(quarterWrapper.RawEmissions.ORISCode) _
                  AndAlso IsNumeric(oris) AndAlso CInt(quarterWrapper.RawEmissions.ORISCode) = CInt(oris) Then
                    quarterData = quarterWrapper.RawEmissions
                Else
                    RaiseMessage(SeverityLevel.WARN, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0066", "Bad ORIS code for XML File.")
                    quarterData = Nothing
                End If

            Catch ex As Exception
                RaiseMessage(SeverityLevel.WARN, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0067", ex.Message)
            End Try
            If quarterData Is Nothing Then
                RaiseMessage(SeverityLevel.DEBUG, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0068", String.Format("Using zero emissions for file {0}.", filename))
            Else
                ' Recalculated CO2 per fuel for the current quarter only. It is rounded and added
                ' to the fuel's running total once the quarter ends.
                Dim quarterFuelCO2Recalc As New Dictionary(Of String, Decimal)
                Dim quarterCO2RecalcTotal As Decimal = 0

                For Each hourlyOperating As HourlyOperatingData In quarterData.HourlyOperatingData
                    ' Only hours for the requested USP with positive OperatingTime are counted;
                    ' hours that failed the check add nothing to any total or count.
                    If hourlyOperating.UnitStackPipeID_ = uspID _
                      AndAlso hourlyOperating.OperatingTime > 0 Then
                        Dim hasInvalidFuelFlowData As Boolean = False
                        Dim hasInvalidGCVData As Boolean = False
                        Dim fuelusagetimecount As Integer = 0
                        Dim co2RecalcTotal As Decimal = 0
                        Dim unitoperatingfuelcode As String = hourlyOperating.FuelCode_
                        ' Starts True when the hour has no fuel-flow records, so the conflict
                        ' message below is not raised for such hours.
                        Dim unitOperatingFuelCodeUsed As Boolean = hourlyOperating.HourlyFuelFlowData.Count = 0
                        For Each hourlyFuelFlowData As HourlyFuelFlowData In hourlyOperating.HourlyFuelFlowData
                            ' Fuel-flow records with zero usage time are ignored and do not count
                            ' toward fuelusagetimecount.
                            If hourlyFuelFlowData.FuelUsageTime_ > 0 Then
                                fuelusagetimecount += 1
                                Dim key As String = hourlyFuelFlowData.FuelCode.ToString
                                Dim fuelData As GHGFuelSummaryDictionary.GHGFuelData = Nothing
                                Dim co2Recalc As Decimal = 0
                                Dim HI As Decimal = 0

                                ' A fuel's Fc factor is looked up only when its entry is first
                                ' created, so it is fixed for the rest of the year. Both branches
                                ' make sure the fuel has a slot in this quarter's recalculation
                                ' map.
                                If (fuelSummaryDictionary.ContainsKey(key)) Then
                                    fuelData = fuelSummaryDictionary(key)
                                    If Not quarterFuelCO2Recalc.ContainsKey(key) Then
                                        quarterFuelCO2Recalc.Add(key, 0)
                                    End If
                                Else
                                    fuelData = New GHGFuelSummaryDictionary.GHGFuelData
                                    fuelData.CO2RecalculationFcFactor = GetFuelFcFactor(key)
                                    fuelSummaryDictionary.Add(key, fuelData)
                                    quarterFuelCO2Recalc.Add(key, 0)
                                End If

                                With fuelData
                                    ' OpHoursTotal counts fuel-hours, so an hour that burns two
                                    ' fuels adds one to each fuel.
                                    .OpHoursTotal += 1
                                    .OpTimeTotal += hourlyFuelFlowData.FuelUsageTime_
                                    For Each FuelFlowDatum As HourlyParameterFuelFlowData In hourlyFuelFlowData.HourlyParameterFuelFlowData
                                        Select Case FuelFlowDatum.ParameterCode
                                            Case HourlyParameterFuelFlowParameterCodeType.CO2

                                                ' Hourly rates are weighted by usage time; for
                                                ' example, a rate of 10 over a 0.5 usage time adds
                                                ' 5.
                                                .CO2Total += FuelFlowDatum.ParameterValueForFuel.Value * hourlyFuelFlowData.FuelUsageTime_
                                            Case HourlyParameterFuelFlowParameterCodeType.HI
                                                ' HI keeps the last HI record's rate for this fuel
                                                ' and feeds the CO2 recalculation below; if no HI
                                                ' record exists, it stays 0 and so does the
                                                ' recalculation.
                                                HI = FuelFlowDatum.ParameterValueForFuel.Value
                                                .HITotal += HI * hourlyFuelFlowData.FuelUsageTime_
                                            Case HourlyParameterFuelFlowParameterCodeType.GCV
                                                ' InvalidGCVCount counts records, so one fuel can
                                                ' add more than one in the same hour.
                                                If (FuelFlowDatum.SampleTypeCode = SulfurSampleTypeCodeType.Invalid) Then
                                                    .InvalidGCVCount += 1
                                                    hasInvalidGCVData = True

                                                End If
                                                ' This source-of-data check sits inside the GCV
                                                ' case, so a fuel-flow record only counts as invalid
                                                ' fuel data when it also carries a GCV parameter
                                                ' record.
                                                If hourlyFuelFlowData.SourceOfDataVolumetricCode = SODVolumetricCodeType.DefaultValueorlookuptableorfixedvalue OrElse _
                                                    hourlyFuelFlowData.SourceOfDataVolumetricCode = SODVolumetricCodeType.FuelAnalysisCalculatedfromHourlyMassMeasurement OrElse _
                                                    hourlyFuelFlowData.SourceOfDataMassCode = SODMassCodeType.DefaultValueorlookuptableorfixedvalue OrElse _
                                                    hourlyFuelFlowData.SourceOfDataMassCode = SODMassCodeType.FuelAnalysisCalculatedfromHourlyMassMeasurement Then
                                                    .InvalidFuelCount += 1
                                                    hasInvalidFuelFlowData = True
                                                End If
                                        End Select
                                    Next
                                    If Not String.IsNullOrEmpty(unitoperatingfuelcode) Then
                                        ' Marks that the unit-level fuel code was matched by a
                                        ' fuel actually used this hour; that decides whether the
                                        ' hour's derived values are also credited to the unit fuel
                                        ' code below.
                                        If unitoperatingfuelcode = key Then
                                            unitOperatingFuelCodeUsed = True
                                        End If
                                    End If

                                    ' FormulaG4 returns an hourly rate already rounded to one
                                    ' place, which is then weighted by this fuel's usage time.
                                    co2Recalc = FormulaG4(HI, .CO2RecalculationFcFactor)
                                    co2Recalc *= hourlyFuelFlowData.FuelUsageTime_
                                    quarterFuelCO2Recalc(key) += co2Recalc
                                    co2RecalcTotal += co2Recalc
                                End With

                            End If
                        Next
                        ' Converts the hour's summed fuel CO2 back to a rate over the unit's
                        ' operating time so it can be rounded like a reported hourly value. For
                        ' example, fuels giving 2.95 and 4.05 over an operating time of 1 give
                        ' 7.0.
                        co2RecalcTotal /= hourlyOperating.OperatingTime_
                        co2RecalcTotal = Math.Round(co2RecalcTotal, mCO2Round)

                        ' The rounded rate is weighted by operating time again before it is added
                        ' to the quarter total.
                        quarterCO2RecalcTotal += co2RecalcTotal * hourlyOperating.OperatingTime_
                        If (Not String.IsNullOrEmpty(unitoperatingfuelcode)) Then
                            ' Derived hourly values are credited to the unit fuel code when the
                            ' hour has no fuel-flow records at all, or when that code is not the
                            ' LowMassSO2ReleaseRate member name and no used fuel matched it.
                            If hourlyOperating.HourlyFuelFlowData.Count = 0 OrElse (unitoperatingfuelcode <> HourlyOperatingFuelCodeType.LowMassSO2ReleaseRate.ToString AndAlso Not unitOperatingFuelCodeUsed) Then
                                Dim fuelData As GHGFuelSummaryDictionary.GHGFuelData = Nothing

                                If (fuelSummaryDictionary.ContainsKey(unitoperatingfuelcode)) Then
                                    fuelData = fuelSummaryDictionary(unitoperatingfuelcode)
                                Else
                                    ' Entries created here keep an Fc factor of 0 and are not in
                                    ' the quarter recalculation map, so they receive no
                                    ' recalculated CO2.
                                    fuelData = New GHGFuelSummaryDictionary.GHGFuelData
                                    fuelSummaryDictionary.Add(unitoperatingfuelcode, fuelData)
                                End If
                                With fuelData
                                    .OpHoursTotal += 1
                                    .OpTimeTotal += hourlyOperating.OperatingTime_
                                    For Each derivedHourlyValueDatum As DerivedHourlyValueData In hourlyOperating.DerivedHourlyValueData
                                        Select Case derivedHourlyValueDatum.ParameterCode
                                            Case DerivedHourlyParameterCodeType.HIA
                                                ' HIA and CO2HCA values are rates weighted by
                                                ' operating time, while the HI and CO2 cases below
                                                ' add their values unweighted.
                                                .HITotal += derivedHourlyValueDatum.AdjustedHourlyValue_.Value * hourlyOperating.OperatingTime_
                                            Case DerivedHourlyParameterCodeType.CO2HCA
                                                .CO2Total += derivedHourlyValueDatum.AdjustedHourlyValue_.Value * hourlyOperating.OperatingTime_
                                            Case DerivedHourlyParameterCodeType.HI
                                                .HITotal += derivedHourlyValueDatum.AdjustedHourlyValue_.Value
                                            Case DerivedHourlyParameterCodeType.CO2
                                                .CO2Total += derivedHourlyValueDatum.AdjustedHourlyValue_.Value
                                        End Select
                                    Next
                                End With
                            End If
                        End If
                        If (Not String.IsNullOrEmpty(unitoperatingfuelcode) AndAlso (Not unitOperatingFuelCodeUsed)) Then
                            ' Reports the unmatched unit fuel code as informational. The
                            ' LowMassSO2ReleaseRate code is reported only when exactly one fuel
                            ' had positive usage time.
                            If unitoperatingfuelcode <> HourlyOperatingFuelCodeType.LowMassSO2ReleaseRate.ToString OrElse fuelusagetimecount = 1 Then
                                'expected conflict
                                RaiseMessage(SeverityLevel.INFO, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0069", _
                                  String.Format("Hour {0} for USP {1} in file {2} has conflicting unit operating fuel code data.", _
                                  hourlyOperating.DateHour_, uspID, filename))
                            End If
                        End If
                        ' These two counters go up at most once per hour, however many fuel
                        ' records in that hour were flagged.
                        If hasInvalidFuelFlowData Then
                            With fuelSummaryDictionary
                                .InvalidFuelHourCount += 1
                            End With
                        End If
                        If hasInvalidGCVData Then
                            With fuelSummaryDictionary
                                .InvalidGCVHourCount += 1
                            End With
                        End If
                    End If
                Next
                With fuelSummaryDictionary
                    ' The quarter's recalculated CO2, both overall and per fuel, is rounded to one
                    ' place before it is added, so the yearly value is a sum of rounded quarter
                    ' values.
                    .CO2RecalculationTotal += Math.Round(quarterCO2RecalcTotal, mCO2Round)
                    ' Every key here was added to fuelSummaryDictionary at the same time it
                    ' entered this map, so the lookup below always finds an entry.
                    For Each key As String In quarterFuelCO2Recalc.Keys
                        With fuelSummaryDictionary(key)
                            .CO2RecalculationTotal += Math.Round(quarterFuelCO2Recalc(key), mCO2Round)
                        End With
                    Next
                End With
            End If
        Next

        ' CO2 and heat-input totals are rounded once, after all quarters. The recalculation totals
        ' are not rounded again here because they already hold sums of rounded values.
        For Each fuelSummary As GHGFuelSummaryDictionary.GHGFuelData In fuelSummaryDictionary.Values
            fuelSummary.CO2Total = Math.Round(fuelSummary.CO2Total, mCO2Round)
            fuelSummary.HITotal = Math.Round(fuelSummary.HITotal, mHIRound)
        Next

        Return fuelSummaryDictionary
    End Function

    ''' <summary>
    ''' Returns a fixed Fc factor for a few fuel codes and 0 for any other code. Enum.IsDefined with
    ''' a string matches member names exactly and case-sensitively, so an unknown or differently
    ''' cased code gives 0, and so does its recalculated CO2.
    ''' </summary>
    Private Function GetFuelFcFactor(ByVal fuelcode As String) As Decimal
        If [Enum].IsDefined(GetType(HourlyFuelFlowFuelCodeType), fuelcode) Then
            Select Case CInt([Enum].Parse(GetType(HourlyFuelFlowFuelCodeType), fuelcode))
                Case HourlyFuelFlowFuelCodeType.DSL, HourlyFuelFlowFuelCodeType.OOL
                    Return 1420
                Case HourlyFuelFlowFuelCodeType.BUT, HourlyFuelFlowFuelCodeType.OGS, HourlyFuelFlowFuelCodeType.LPG, _
                     HourlyFuelFlowFuelCodeType.PRP
                    Return 1040
                Case HourlyFuelFlowFuelCodeType.OIL
                    Return 1190
                Case Else
                    Return 0
            End Select
        Else
            Return 0
        End If
    End Function
    Private Function FormulaG4(ByVal HI As Decimal, ByVal Fc As Decimal) As Decimal
        ' For example, HI 100 with Fc 1040 gives 1040 × 100 × 0.0025974025974026 × 44 / 2000 ≈
        ' 5.943, which rounds to 5.9; Fc 0 always gives 0.
        Return Math.Round((Fc * HI * 0.0025974025974026D * 44) / 2000, mCO2Round)
    End Function

    ''' <summary>
    ''' Builds unit-level CEMS totals for the year from derived hourly values, with a per-fuel
    ''' breakdown in UnitFuelSummary. It counts hours with missing-data MODC codes for CO2, stack
    ''' flow and moisture, and averages the positive Fc factors it sees. Quarters that fail to load
    ''' or match the ORIS code are skipped in the same way as in GetGHGFuelSummaries.
    ''' </summary>
    Public Function GetGHGCEMSSummary(ByVal oris As String, ByVal uspID As String, ByVal q1XMLFile As String, _
                                         ByVal q2XMLFile As String, ByVal q3XMLFile As String, ByVal q4XMLFile As String) As GHGCEMSSummary
        Dim summary As New GHGCEMSSummary
        ' Running sum and count of positive hourly Fc factors, used for AverageFcFactor at the
        ' end.
        Dim fcFactorTotal As Decimal = 0
        Dim fcFactorCount As Decimal = 0
        For quarter As Integer = 1 To 4
            Dim filename As String = ""
            Select Case quarter
                Case 1 : filename = q1XMLFile
                Case 2 : filename = q2XMLFile
                Case 3 : filename = q3XMLFile
                Case 4 : filename = q4XMLFile
            End Select
            Dim quarterData As Emissions = Nothing
            Try
                Dim quarterWrapper As New EmissionsWrapper()
                quarterWrapper.ReadFromFile(filename, True)
                If quarterWrapper.RawEmissions IsNot Nothing AndAlso IsNumeric(quarterWrapper.RawEmissions.ORISCode) _
                  AndAlso IsNumeric(oris) AndAlso CInt(quarterWrapper.RawEmissions.ORISCode) = CInt(oris) Then
                    quarterData = quarterWrapper.RawEmissions
                Else
                    RaiseMessage(SeverityLevel.WARN, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0076", "Bad ORIS code for XML File.")
                    quarterData = Nothing
                End If

            Catch ex As Exception
                RaiseMessage(SeverityLevel.WARN, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0077", ex.Message)
            End Try
            If quarterData Is Nothing Then
                RaiseMessage(SeverityLevel.DEBUG, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0078", String.Format("Using zero emissions for file {0}.", filename))
            Else
                For Each hourlyOperating As HourlyOperatingData In quarterData.HourlyOperatingData
                    ' Here the filter uses OperatingTime_, the same value that weights HIA and
                    ' CO2HCA below.
                    If hourlyOperating.UnitStackPipeID_ = uspID AndAlso hourlyOperating.OperatingTime_ > 0 Then
                        Dim invalidCO2 As Boolean = False
                        Dim invalidH2O As Boolean = False
                        Dim invalidSF As Boolean = False
                        Dim CO2 As Decimal = 0
                        Dim HI As Decimal = 0

                        Dim fuelCode = hourlyOperating.FuelCode_
                        Dim Fc As Decimal = hourlyOperating.FcFactor_
                        If Fc > 0 Then
                            fcFactorTotal += Fc
                            fcFactorCount += 1

                        End If
                        ' For each parameter, the last matching monitor record decides the invalid
                        ' flag for the hour.
                        For Each monitorhourly As MonitorHourlyValueData In hourlyOperating.MonitorHourlyValueData
                            Select Case monitorhourly.ParameterCode
                                Case MonitorHourlyParameterCodeType.CO2
                                    invalidCO2 = MODCCodeIsForMissingData(monitorhourly.MODCCode)
                                Case MonitorHourlyParameterCodeType.FlowRate
                                    invalidSF = MODCCodeIsForMissingData(monitorhourly.MODCCode)
                                Case MonitorHourlyParameterCodeType.Moisture
                                    invalidH2O = MODCCodeIsForMissingData(monitorhourly.MODCCode)
                                    summary.FoundH2OData = True
                            End Select
                        Next
                        Dim FcFactor As Nullable(Of Decimal) = hourlyOperating.FcFactor_

                        ' The derived loop runs after the monitor loop, so a CO2M or H2O derived
                        ' record overrides the flag set from the monitor CO2 or moisture record.
                        For Each derivedhourly As DerivedHourlyValueData In hourlyOperating.DerivedHourlyValueData
                            Select Case derivedhourly.ParameterCode
                                Case DerivedHourlyParameterCodeType.CO2M
                                    invalidCO2 = MODCCodeIsForMissingData(derivedhourly.MODCCode)
                                Case DerivedHourlyParameterCodeType.H2O
                                    invalidH2O = MODCCodeIsForMissingData(derivedhourly.MODCCode)
                                    summary.FoundH2OData = True
                                Case DerivedHourlyParameterCodeType.HIA
                                    ' HIA and CO2HCA rates are weighted by operating time, and HI
                                    ' and CO2 values are used as they are. If more than one
                                    ' appears, the last record read sets the hour's value.
                                    HI = derivedhourly.AdjustedHourlyValue_ * hourlyOperating.OperatingTime_
                                Case DerivedHourlyParameterCodeType.CO2HCA 'co2
                                    CO2 = derivedhourly.AdjustedHourlyValue_ * hourlyOperating.OperatingTime_
                                Case DerivedHourlyParameterCodeType.HI
                                    HI = derivedhourly.AdjustedHourlyValue_
                                Case DerivedHourlyParameterCodeType.CO2
                                    CO2 = derivedhourly.AdjustedHourlyValue_
                            End Select
                        Next
                        ' When the hour has no fuel code, a placeholder ending in "?" is chosen
                        ' from the Fc factor. A missing Fc factor reads as 0 and, like any
                        ' unlisted value, maps to "??".
                        If String.IsNullOrEmpty(fuelCode) Then
                            Select Case FcFactor.GetValueOrDefault
                                Case 1970
                                    fuelCode = "C?"
                                Case 1800, 1840, 1810
                                    fuelCode = "C?"
                                Case 1850
                                    fuelCode = "PTC?"
                                Case 1040
                                    fuelCode = "PNG?"
                                Case 1190
                                    fuelCode = "PRP?"
                                Case 1250
                                    fuelCode = "BUT?"
                                Case 1420
                                    fuelCode = "DSL?"
                                Case 1820
                                    fuelCode = "R?"
                                Case 1920, 1830
                                    fuelCode = "W?"
                                Case Else
                                    fuelCode = "??"
                            End Select
                        End If
                        If Not String.IsNullOrEmpty(fuelCode) Then
                            'build up fuelSummaryData
                            Dim fuelData As GHGFuelSummaryDictionary.GHGFuelData = Nothing

                            ' Per-fuel entries are created on first sight of a code and are shared
                            ' by every later hour with the same code, across quarters.
                            If (summary.UnitFuelSummary.ContainsKey(fuelCode)) Then
                                fuelData = summary.UnitFuelSummary(fuelCode)
                            Else
                                fuelData = New GHGFuelSummaryDictionary.GHGFuelData
                                summary.UnitFuelSummary.Add(fuelCode, fuelData)
                            End If
                            If fuelData IsNot Nothing Then
                                With fuelData
                                    .OpHoursTotal += 1
                                    .OpTimeTotal += hourlyOperating.OperatingTime_
                                    .CO2Total += CO2
                                    .HITotal += HI


                                End With
                            End If

                        End If
                        ' Unit totals include every counted hour, whichever fuel code it was filed
                        ' under.
                        With summary
                            .OpHoursTotal += 1
                            .OpTimeTotal += hourlyOperating.OperatingTime_
                            .CO2Total += CO2
                            .HITotal += HI


                        End With
                        ' Each invalid counter goes up at most once per hour.
                        If invalidCO2 Then
                            With summary
                                .InvalidCO2Count += 1
                            End With
                        End If
                        If invalidH2O Then
                            With summary
                                .InvalidH2OCount += 1
                            End With
                        End If
                        If invalidSF Then
                            With summary
                                .InvalidStackFlowCount += 1
                            End With
                        End If
                    End If

                Next
            End If
        Next
        'round
        summary.CO2Total = Math.Round(summary.CO2Total, mCO2Round)
        summary.HITotal = Math.Round(summary.HITotal, mHIRound)
        ' Per-fuel totals use the same precisions as the unit totals, and are rounded only after
        ' all quarters are summed.
        For Each fuelSummary As GHGFuelSummaryDictionary.GHGFuelData In summary.UnitFuelSummary.Values
            fuelSummary.CO2Total = Math.Round(fuelSummary.CO2Total, mCO2Round)
            fuelSummary.HITotal = Math.Round(fuelSummary.HITotal, mHIRound)
        Next
        ' AverageFcFactor stays at its default of 0 when no hour had a positive Fc factor.
        ' Otherwise it is the mean rounded to a whole number, so 1040, 1040 and 1041 give 1040.
        If fcFactorCount <> 0 Then
            summary.AverageFcFactor = Decimal.Round(fcFactorTotal / fcFactorCount, 0)
        End If
        Return summary
    End Function

    ''' <summary>
    ''' Decides whether a MODC code marks an hour's value as missing or invalid data; only the codes
    ''' listed in the True case do.
    ''' </summary>
    Private Function MODCCodeIsForMissingData(ByVal modc As MODCCodeType) As Boolean

        Select Case modc
            ' This code returns False, the same as any code that is not listed.
            Case MODCCodeType.ValueAdjustedtoSubstitutetoData
                Return False
            Case MODCCodeType.RATARelativeAccuracyTestAuditPeriod, _
                 MODCCodeType.FailureofRAQAAFailureofRATAasrequiredbyQA, _
                 MODCCodeType.FailureofRACGAFailureof7DayPurgeCheck, _
                 MODCCodeType.Failureof7DayCal, _
                 MODCCodeType.InabilitytoValidateRATAorSAQA, _
                 MODCCodeType.Inabilitytovalidatedataforsubstitution, _
                 MODCCodeType.DataInvalidbecauseoftheeffectsofNOxw2, _
                 MODCCodeType.Pollutantratedataorcorrectionfactornotavailable, _
                 MODCCodeType.FailureofDataInvalidationPeriodinitiatedbyanyotherPollutantMonitoringSystem
                Return True

            Case Else
                Return False
        End Select


    End Function

    ''' <summary>
    ''' Maps quarter numbers to the full path of the newest matching file in the directory. A file
    ''' matches when its ORIS code and year agree and it has a summary row for the USP. Returns
    ''' Nothing when the directory is missing or cannot be opened, and possibly fewer than four
    ''' entries otherwise.
    ''' </summary>
    Public Function FindEmissionFileNamesForYear(ByVal oris As String, ByVal usp As String, ByVal year As Integer, ByVal dir As String) As IDictionary(Of Integer, String)

        Dim aRet As New Dictionary(Of Integer, String)
        Dim dirInfo As IO.DirectoryInfo
        Try
            dirInfo = New IO.DirectoryInfo(dir)
            If Not dirInfo.Exists Then
                RaiseMessage(SeverityLevel.WARN, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0070", _
                  String.Format("Invalid directory {0}.", dir))
                Return Nothing
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.WARN, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0071", _
                  String.Format("Invalid directory {0}: {1}", dir, ex.Message))
            Return Nothing
        End Try
        ' Only .xml files directly inside the directory are read; subfolders are not searched.
        Dim files As IO.FileInfo() = dirInfo.GetFiles("*.xml", IO.SearchOption.TopDirectoryOnly)

        Dim sorted As New SortedList(Of String, String)
        Dim key As String = ""
        For Each fileinfo As IO.FileInfo In files
            ' The key starts with the creation time to the second, so sorting the keys orders
            ' files by creation time. The file name at the end keeps keys unique when two files
            ' share a timestamp, which keeps Add from throwing.
            key = String.Format("{0:yyyyMMddHHmmss}:{1}", fileinfo.CreationTime, fileinfo.Name)
            sorted.Add(key, fileinfo.FullName)

        Next
        ' Walks from newest to oldest so that the first file found for each quarter is the most
        ' recently created.
        For index As Integer = sorted.Count - 1 To 0 Step -1
            Dim filename As String = sorted.Item(sorted.Keys(index))
            Dim quarter_num As Nullable(Of Integer) = Nothing
            Try
                Dim ew As New EmissionsWrapper()
                ' A file that ReadFromFile reports as not read, or that throws, is skipped; parse
                ' errors only raise a warning.
                If ew.ReadFromFile(filename, True) Then
                    If ew.RawEmissions IsNot Nothing AndAlso IsNumeric(ew.RawEmissions.ORISCode) AndAlso IsNumeric(oris) AndAlso _
                      CInt(ew.RawEmissions.ORISCode) = CInt(oris) AndAlso ew.RawEmissions.Year = year.ToString Then
                        For Each summary As SummaryValueData In ew.RawEmissions.SummaryValueData
                            If summary.USPID = usp Then
                                ' The quarter comes from the file's first date in the quarter; the
                                ' summary-row loop only confirms the USP is present.
                                quarter_num = CalendarRoutines.GetQuarterNumber(ew.RawEmissions.FirstDateInQuarter_)
                                Exit For
                            End If
                        Next
                    End If
                End If

            Catch ex As Exception
                RaiseMessage(SeverityLevel.WARN, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0072", _
                  String.Format("Error in parsing Emission file {0}.", filename))
            End Try
            If quarter_num.HasValue Then
                ' Older files for a quarter that is already filled are ignored with a duplicate
                ' warning naming both paths.
                If Not aRet.ContainsKey(quarter_num.Value) Then
                    aRet.Add(quarter_num.Value, filename)
                Else
                    RaiseMessage(SeverityLevel.WARN, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0073", _
                      String.Format("Duplicate Emission files found {0}, {1}.", filename, aRet.Item(quarter_num.Value)))
                End If
            End If
            ' Stops scanning once all four quarters have a file, so older files are never opened.
            If aRet.Count = 4 Then
                Exit For
            End If


        Next
        Return aRet


    End Function

    ''' <summary>
    ''' Per-fuel results keyed by fuel code string, plus fields for facility-wide totals. The
    ''' constructors are Friend, so only code in the same assembly can create instances.
    ''' </summary>
    Public Class GHGFuelSummaryDictionary
        Inherits Dictionary(Of String, GHGFuelSummaryDictionary.GHGFuelData)

        ''' <summary>
        ''' Sum over quarters of each quarter's recalculated CO2, rounded to one place per quarter.
        ''' </summary>
        Public CO2RecalculationTotal As Decimal = 0
        ''' <summary>
        ''' Hours that had at least one fuel-flow record with a default or calculated source-of-data
        ''' code; counted once per hour.
        ''' </summary>
        Public InvalidFuelHourCount As Integer = 0
        ''' <summary>
        ''' Hours that had at least one GCV record with an invalid sample type; counted once per
        ''' hour.
        ''' </summary>
        Public InvalidGCVHourCount As Integer = 0
        Friend Sub New()
            MyBase.New

        End Sub
        ''' <summary>
        ''' Totals for one fuel; the same type holds both fuel-flow results and CEMS per-fuel
        ''' results.
        ''' </summary>
        Public Class GHGFuelData
            Public CO2Total As Decimal = 0
            ''' <summary>
            ''' Sum of quarter-rounded recalculated CO2 for this fuel; only set by
            ''' GetGHGFuelSummaries.
            ''' </summary>
            Public CO2RecalculationTotal As Decimal = 0
            Public InvalidFuelCount As Integer = 0
            Public InvalidGCVCount As Integer = 0
            Public HITotal As Decimal = 0
            ''' <summary>
            ''' Number of hours counted for this fuel, while OpTimeTotal sums the fractional usage
            ''' or operating times.
            ''' </summary>
            Public OpHoursTotal As Integer = 0
            Public OpTimeTotal As Decimal = 0

            ''' <summary>
            ''' Set once when the fuel's entry is first created from a fuel-flow record; entries
            ''' created from a unit fuel code keep 0.
            ''' </summary>
            Public CO2RecalculationFcFactor As Decimal = 0
            Friend Sub New()
                MyBase.New
            End Sub
        End Class

    End Class

    ''' <summary>
    ''' Unit-level CEMS totals for a year, filled and rounded by GetGHGCEMSSummary.
    ''' </summary>
    Public Class GHGCEMSSummary
        Public OpTimeTotal As Decimal = 0

        Public OpHoursTotal As Integer = 0
        Public CO2Total As Decimal = 0
        Public HITotal As Decimal = 0
        ''' <summary>
        ''' Rounded mean of the positive hourly Fc factors; left at 0 when there were none.
        ''' </summary>
        Public AverageFcFactor As Decimal
        Public InvalidCO2Count As Integer = 0
        Public InvalidStackFlowCount As Integer = 0
        Public InvalidH2OCount As Integer = 0
        Public FoundH2OData As Boolean = False 'if found moisture data
        ''' <summary>
        ''' Per-fuel breakdown of the same hours, keyed by fuel code or by an Fc-based placeholder
        ''' ending in "?".
        ''' </summary>
        Public UnitFuelSummary As New GHGFuelSummaryDictionary
    End Class

End Module
