' Prepares the quarter's reported unit Fc- and Fd-factor hourly series from the raw imported
' series, for each unit-stack-pipe that needs one. Both public entry points select eligible
' unit-stack-pipes and then share one path. GetKeysAndDPAs builds the keys and looks up the
' series. PrepareFFactor_OneUSP clones the raw series under the reported key, rounds it and adds
' it. EvaluateReportData then warns about operating hours with a missing or non-positive factor.
' The reported operating time series must already be in the reported dictionary, and each step's
' False is carried up to the caller.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport

Namespace Lantarel.Breeze.EmissionsMain.DataPrep
    Public Class UnitFFactors

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Decimal places kept in every value of the reported F-factor series; for example 1040.27
        ''' becomes 1040.3.
        ''' </summary>
        Private Const cRoundingDigits_FFactor As Integer = 1

        ''' <summary>
        ''' Prepares the Fc factor for each unit-stack-pipe with an Fc CO2, NOx or SO2 formula
        ''' defined between firstDateInQuarter and the quarter's last date; returns False if any of
        ''' them failed.
        ''' </summary>
        Public Shared Function PrepareFcFactor(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean
            ' Initialize
            Dim success As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateInQuarter(firstDateInQuarter)

            ' Loop through all unit-stack-pipes and prepare fc factor data
            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

                ' One F factor calculation is required for each formula in the monitoring plan
                If (usp.IsFormulaDefined_(FormulaCategory.Fc_CO2, firstDateInQuarter, lastDateInQuarter)) OrElse _
                    (usp.IsFormulaDefined_(FormulaCategory.Fc_NOx, firstDateInQuarter, lastDateInQuarter)) OrElse _
                    (usp.IsFormulaDefined_(FormulaCategory.Fc_SO2, firstDateInQuarter, lastDateInQuarter)) Then

                    ' And rather than AndAlso, so the remaining unit-stack-pipes are still
                    ' prepared after one fails, while success stays False.
                    success = success And PrepareFFactor_OneUSP(True, mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData)

                End If

            Next

            Return success

        End Function

        ''' <summary>
        ''' Same as PrepareFcFactor for the Fd formulas, but the unit-stack-pipe must also have a
        ''' CEMS monitoring method in the quarter; an Fd formula without CEMS yields no series and
        ''' no message.
        ''' </summary>
        Public Shared Function PrepareFdFactor(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean
            ' Initialize
            Dim success As Boolean = True
            Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateInQuarter(firstDateInQuarter)

            ' Loop through all unit-stack-pipes and prepare Fd factor data
            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_

                ' One F factor calculation is required for each formula in the monitoring plan
                If (usp.IsFormulaDefined_(FormulaCategory.Fd_CO2, firstDateInQuarter, lastDateInQuarter)) OrElse _
                    (usp.IsFormulaDefined_(FormulaCategory.Fd_O2, firstDateInQuarter, lastDateInQuarter)) OrElse _
                    (usp.IsFormulaDefined_(FormulaCategory.Fd_NOx, firstDateInQuarter, lastDateInQuarter)) OrElse _
                    (usp.IsFormulaDefined_(FormulaCategory.Fd_SO2, firstDateInQuarter, lastDateInQuarter)) Then

                    If usp.IsMonMethodDefined_(MonMethodCategory.CEMS, firstDateInQuarter, lastDateInQuarter) Then

                        success = success And PrepareFFactor_OneUSP(False, mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData)

                    End If

                End If

            Next

            Return success

        End Function

        ''' <summary>
        ''' Prepares one unit's reported factor series, with useFcFactor choosing the Fc (True) or
        ''' Fd (False) keys and messages; returns False when the lookups failed or bad hours were
        ''' found.
        ''' </summary>
        Private Shared Function PrepareFFactor_OneUSP(ByVal useFcFactor As Boolean, ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, _
           ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean

            Dim success As Boolean = True

            ' Get keys and data objects
            Dim reportUnitOpTimeDPA As IDPANumeric = Nothing
            Dim rawDPA As IDPANumeric = Nothing
            Dim reportKey As String = Nothing
            success = success And GetKeysAndDPAs(useFcFactor, mp.ORISCode_, usp.ID_, firstDateInQuarter, rawHourlyData, reportHourlyData, _
                reportUnitOpTimeDPA, rawDPA, reportKey)

            ' F factor
            If success And (rawDPA IsNot Nothing) Then
                ' Reached only when the lookups passed and raw data exists; this keeps
                ' EvaluateReportData from reading a missing operating time series, which makes
                ' GetKeysAndDPAs return False. When only a reported series already exists, rawDPA
                ' is Nothing and nothing is added.
                Dim reportDPA As IDPANumeric = CType(rawDPA.Clone(reportKey), IDPANumeric)
                reportDPA.RoundingDigits = cRoundingDigits_FFactor
                reportDPA.RoundAllValues()
                ' Added before evaluation, so the series stays in the reported data even when
                ' EvaluateReportData finds bad hours.
                reportHourlyData.Add(reportDPA.Key, reportDPA)

                success = success And EvaluateReportData(useFcFactor, reportDPA, reportUnitOpTimeDPA)
            End If

            Return success

        End Function

        ''' <summary>
        ''' Builds the operating time, raw and reported keys from the ORIS code and unit-stack-pipe
        ''' ID and returns the looked-up series through the ByRef arguments. It passes only when the
        ''' operating time series exists and exactly one of the raw and reported factor series
        ''' exists.
        ''' </summary>
        Private Shared Function GetKeysAndDPAs(ByVal useFcFactor As Boolean, ByVal oris As Integer, _
                                ByVal uspID As String, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, _
                                ByVal reportHourlyData As DPADictionary, ByRef reportUnitOpTimeDPA As IDPANumeric, _
                                ByRef rawDPA As IDPANumeric, ByRef reportKey As String) As Boolean
            Dim success As Boolean = True

            ' Identify in/out report/raw items based on the useFcFactor flag
            Dim reportUnitOpTimeKey As String
            Dim rawKey As String
            Dim dpa As IDPANumeric
            Dim fNumeral As String
            Dim rawSource As BreezeHourlyParameterEnum
            Dim reportSource As ReportedHourlyDataParameterEnum
            If useFcFactor Then
                fNumeral = "c"
                rawSource = BreezeHourlyParameterEnum.Unit_FcFactor
                reportSource = ReportedHourlyDataParameterEnum.Unit_FcFactor
            Else
                fNumeral = "d"
                rawSource = BreezeHourlyParameterEnum.Unit_FdFactor
                reportSource = ReportedHourlyDataParameterEnum.Unit_FdFactor
            End If

            ' Assemble reported and raw keys
            reportUnitOpTimeKey = ReportedHourlyData.AssembleKey(oris, uspID, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
            rawKey = HourlyParameterFunctions.AssembleItemName(oris, uspID, rawSource, Nothing)
            reportKey = ReportedHourlyData.AssembleKey(oris, uspID, reportSource, Nothing)

            ' Find reported and raw DPAs
            reportUnitOpTimeDPA = CType(reportHourlyData.ItemOrNothing(reportUnitOpTimeKey), IDPANumeric)
            rawDPA = CType(rawHourlyData.ItemOrNothing(rawKey), IDPANumeric)
            dpa = CType(reportHourlyData.ItemOrNothing(reportKey), IDPANumeric)

            ' Error if the raw op time data doesn't exist
            If reportUnitOpTimeDPA Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0107", "Unit operating time data does not exist.", _
                     New String() {"Key=" & reportUnitOpTimeKey})
                success = False
            End If

            ' Make sure that one of the data objects exists and the other does not
            If Not ((rawDPA Is Nothing) Xor (dpa Is Nothing)) Then
                ' This branch is entered when the raw and reported series are both missing or both
                ' present.
                If rawDPA Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0846", String.Format("Unit F{0}-factor does not exist.", fNumeral), _
                         New String() {"Key=" & rawKey})
                ElseIf dpa Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0847", String.Format("Unit F{0}-factor has already been prepared.", fNumeral), _
                         New String() {"Key=" & reportKey})
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0848", String.Format("Both raw and report F{0}-factor should not exist.", fNumeral), _
                         New String() {"RawKey=" & rawKey, "ReportKey=" & reportKey})
                End If

                success = False
            End If

            Return success

        End Function


        ''' <summary>
        ''' Counts operating hours with a bad factor and raises one warning with the count and the
        ''' first bad timestamp; returns True only when no hour is bad. Hours are matched by index,
        ''' so both series are expected to cover the same hours.
        ''' </summary>
        Private Shared Function EvaluateReportData(ByVal useFcFactor As Boolean, _
           ByVal reportDPA As IDPANumeric, ByVal reportUnitOpTimeDPA As IDPANumeric) As Boolean

            Dim fNumeral As String = "d"
            If useFcFactor Then fNumeral = "c"

            ' Find the nulls
            Dim invalidHours As Integer
            Dim firstProblemTStamp As Date
            For i As Integer = 0 To reportDPA.Count - 1

                ' Find the nulls + make sure the unit is NOT offline
                If Not reportUnitOpTimeDPA.GetValue_Decimal(i).IsNullOrZero Then

                    ' Check for a good value
                    Dim rawVal As TermiteDecimal = reportDPA.GetValue_Decimal(i)
                    ' A factor is bad when null, zero or negative; hours whose operating time is
                    ' null or zero are skipped, so a null factor while offline is accepted.
                    If (rawVal.IsNull) OrElse (rawVal.Value <= 0) Then
                        invalidHours += 1
                        If invalidHours = 1 Then
                            ' Only the first bad hour's timestamp is kept; it is read only when
                            ' invalidHours > 0.
                            firstProblemTStamp = reportDPA.TimestampForIndex(i)
                        End If
                    End If

                End If

            Next

            If invalidHours > 0 Then
                ' The format arguments are ordered count, timestamp, letter, so {2} is c or d; for
                ' example 3 bad hours give one warning naming 3 hours and the earliest of them.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0034", _
                     String.Format("Unit F{2}-factor data is bad for {0} hours. Hourly values must be > 0. First problem at {1}.", _
                                   invalidHours, firstProblemTStamp.ToString, fNumeral), _
                     New String() {"Key=" & reportDPA.Key})
            End If

            Return (invalidHours = 0)

        End Function

    End Class
End Namespace
