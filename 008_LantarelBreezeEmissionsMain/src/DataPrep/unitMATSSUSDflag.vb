' Builds the hourly MATS startup/shutdown flag series for one quarter for each location that has a
' MATS SU/SD flag method defined in that quarter. GetKeysAndDPAs finds the operating time, load
' and raw code series, and it flags inputs that are missing or already prepared. PrepareData maps
' each raw numeric code to Startup, Shutdown or None using the code lists held by the DIWrapper,
' and stores the result under the report key. EvaluateReportData then counts the hours that carry
' a flag while the unit was offline. A location succeeds only when a raw code series exists and
' was mapped.
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.DataImport


Namespace Lantarel.Breeze.EmissionsMain.DataPrep
<CLSCompliant(True)> Public Class UnitMATSSUSDFlag

   ''' <summary>
   ''' The private constructor means the class is never instantiated; callers use the shared
   ''' PrepareData.
   ''' </summary>
   Private Sub New()
   End Sub

    ''' <summary>
    ''' Returns False if any location with the method fails key lookup, has no raw code series, or
    ''' fails evaluation; locations without the method are skipped.
    ''' </summary>
    Public Shared Function PrepareData(ByVal di As DIWrapper, ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary) As Boolean

        Const BEMMsgBase = "BEM-108"
        Const BEMMsgStart = BEMMsgBase & "4"
        Const BEMMsgEnd = BEMMsgBase & "9"

        Dim allSuccess As Boolean = True

        Dim opHrsDPA As IDPANumeric = Nothing
        Dim loadDPA As IDPANumeric = Nothing

        Dim rawCodeKey As String = Nothing
        Dim rawCodeDPA As IDPANumeric = Nothing
        Dim reportCodeKey As String = Nothing

        Dim lastDateInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()

            ' A location with no MATS SU/SD flag method overlapping the quarter adds nothing and
            ' leaves the result unchanged.
            If usp.IsMonMethodDefined_(MonMethodCategory.MonitoringMATSSUSDFlag, firstDateInQuarter, lastDateInQuarter) Then

                If GetKeysAndDPAs(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, opHrsDPA, loadDPA, rawCodeKey, rawCodeDPA, reportCodeKey) Then

                    Dim reportDPA As DPA(Of MATSStartupShutdownFlagType) = Nothing

                    If rawCodeDPA IsNot Nothing Then
                        ' The series starts at firstDateInQuarter and is filled by the raw series'
                        ' index positions, one entry for every raw hour.
                        reportDPA = New DPA(Of MATSStartupShutdownFlagType)(reportCodeKey, firstDateInQuarter, reportCodeKey)
                        Dim rawCodeValue As New TermiteDecimal
                        For i As Integer = 0 To rawCodeDPA.Count - 1
                            rawCodeValue = rawCodeDPA.GetValue_Decimal(i)
                            If rawCodeValue.HasValue Then
                                ' The startup list is checked first, so a code in both lists maps
                                ' to Startup.
                                If di.Utils_MATSStartupCodes.Contains(CInt(rawCodeValue)) Then
                                    reportDPA.SetValue(i, MATSStartupShutdownFlagType.Startup)
                                ElseIf di.Utils_MATSShutdownCodes.Contains(CInt(rawCodeValue)) Then
                                    reportDPA.SetValue(i, MATSStartupShutdownFlagType.Shutdown)
                                Else
                                    reportDPA.SetValue(i, MATSStartupShutdownFlagType.None)
                                End If
                            Else
                                ' A null raw hour becomes None, the same as an unknown code, so
                                ' every hour gets a value.
                                reportDPA.SetValue(i, MATSStartupShutdownFlagType.None)
                            End If
                        Next
                        reportHourlyData.Add(reportCodeKey, reportDPA)

                        ' Evaluation uses the operating-time series by the same index positions as
                        ' the new flag series.
                        allSuccess = allSuccess And EvaluateReportData(reportDPA, opHrsDPA, usp)
                    End If

                    ' When the raw series is absent, reportDPA stays Nothing here, so the location
                    ' counts as a failure and no series is added.
                    allSuccess = allSuccess AndAlso reportDPA IsNot Nothing

                Else
                    allSuccess = False
                End If
            End If
        Next

        Return allSuccess

    End Function

    ''' <summary>
    ''' Resolves the four keys and the three input series through ByRef parameters. It returns False
    ''' if the raw entry cannot be read as numeric, if there is no raw entry and no load series, if
    ''' operating time is missing, or if a result already exists under the report key. It checks
    ''' every condition, so more than one warning can be raised.
    ''' </summary>
    Private Shared Function GetKeysAndDPAs(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, _
            ByVal rawHourlyData As DPADictionary, ByVal reportHourlyData As DPADictionary, _
            ByRef opTimeDPA As IDPANumeric, ByRef loadDPA As IDPANumeric, ByRef rawCodeKey As String, ByRef rawCodeDPA As IDPANumeric, ByRef reportCodeKey As String) As Boolean

        Const BEMMsgBase = "BEM-108"
        Const BEMMsgTypeConversion = BEMMsgBase & "4"
        Const BEMMsgNoLoad = BEMMsgBase & "5"
        Const BEMMsgNoOpTime = BEMMsgBase & "6"
        Const BEMMsgAlreadyPrepared = BEMMsgBase & "7"

        Dim allSuccess As Boolean = True

        Dim opHrsKey As String
        Dim loadKey As String
        opHrsKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
        loadKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Load, Nothing)

        opTimeDPA = TryCast(reportHourlyData.ItemOrNothing(opHrsKey), IDPANumeric)
        loadDPA = TryCast(reportHourlyData.ItemOrNothing(loadKey), IDPANumeric)

        rawCodeKey = HourlyParameterFunctions.AssembleItemName(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.Unit_MATSSUSDFlag, Nothing)
        reportCodeKey = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_MATSSUSDFlag, Nothing)

        If rawHourlyData.ContainsKey(rawCodeKey) Then
            rawCodeDPA = TryCast(rawHourlyData.ItemOrNothing(rawCodeKey), IDPANumeric)
            If rawCodeDPA Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, BEMMsgTypeConversion, "Type conversion of MATS operating code.", "Key=" + rawCodeKey)
                allSuccess = False
            End If
        Else
            rawCodeDPA = Nothing
            If loadDPA Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, BEMMsgNoLoad, "Load Data not prepared, cannot determine MATS operating code FROMUNITS.", "Key=" + loadKey)
                allSuccess = False
            End If
        End If

        If opTimeDPA Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, BEMMsgNoOpTime, "Unit operating time data does not exist.", "Key=" + opHrsKey)
            allSuccess = False
        End If

        ' An existing result is never overwritten; the caller then skips this location and reports
        ' failure.
        If reportHourlyData.ItemOrNothing(reportCodeKey) IsNot Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, BEMMsgAlreadyPrepared, "MATS operating code has already been prepared.", "Key=" + reportCodeKey)
            allSuccess = False
        End If


        Return allSuccess

    End Function

    ''' <summary>
    ''' Only hours with null or zero operating time and a flag other than None are counted. The
    ''' offline count, with the timestamp of its first hour, produces an info message only, and the
    ''' result depends on invalidStartupCount alone.
    ''' </summary>
    Private Shared Function EvaluateReportData(ByVal reportDPA As DPA(Of MATSStartupShutdownFlagType), ByVal reportUnitOpTime As IDPANumeric, _
                                           ByVal usp As IUnitStackPipe) As Boolean

        Const BEMMsgBase = "BEM-108"
        Const BEMMsgNotUp = BEMMsgBase & "8"
        Const BEMMsgNotValidStartup = BEMMsgBase & "9"

        Dim invalidStartupCount As Integer = 0
        Dim offlineFlaggedHours As Integer = 0
        Dim firstBadTime As Date = Nothing

        For i As Integer = 0 To reportDPA.Count - 1

            Dim currentStartupShutdownType As MATSStartupShutdownFlagType = DirectCast(reportDPA.GetValue(i), MATSStartupShutdownFlagType)
            Dim currentOpHrVal As TermiteDecimal = reportUnitOpTime.GetValue_Decimal(i)

            If currentOpHrVal.IsNullOrZero Then
                If currentStartupShutdownType <> MATSStartupShutdownFlagType.None Then
                    ' The timestamp is taken only on the first offending hour, so the message
                    ' names the earliest one in index order.
                    If offlineFlaggedHours = 0 Then
                        firstBadTime = reportUnitOpTime.TimestampForIndex(i)
                    End If
                    offlineFlaggedHours += 1
                End If
            End If


        Next

        If offlineFlaggedHours > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, BEMMsgNotUp, "MATS operating code specified for " & offlineFlaggedHours & " hour(s) while the unit was offline. First occurrence at " & firstBadTime.ToString & ".", "Key=" + reportDPA.Key)
        End If

        If invalidStartupCount > 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Info, BEMMsgNotValidStartup, "Invalid MATS operating code specified for " & invalidStartupCount & " hours.", "Key=" + reportDPA.Key)
        End If

        Return invalidStartupCount = 0

    End Function


End Class
End Namespace
