' Builds per-calendar-day MATS summaries from hourly data series and then averages them. Each
' builder walks its aligned hourly series by index. It opens a new MATSDailySummary whenever the
' timestamp's date changes and stores it in a SortedList keyed by that midnight date. One builder
' reads string op codes with monitor codes; the other reads op times, enum op codes and MODC
' values. Each counted hour adds to the operating hours, and also either to the hourly-average
' total and count or to the excluded hours. QueueAverage then pools those day totals into one
' hour-weighted average.
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Common.General

Public Module MATSDailySummaries

#Region "To support new data approach: Classic Breeze SampleType = 4"

    Friend Function MATSSummariesFromHistoryDPAs(ByVal MATSOpCodes As DPA(Of String), ByVal MATSEmissions As DPANumeric(Of TermiteDecimalMC)) As SortedList(Of Date, MATSDailySummary)
        ' The two series are read at the same index, so they must be non-null and aligned, with
        ' equal counts and the same begin date; otherwise Nothing is returned instead of a partial
        ' result.
        If MATSOpCodes Is Nothing OrElse MATSEmissions Is Nothing _
            OrElse MATSOpCodes.Count <> MATSEmissions.Count _
            OrElse MATSOpCodes.BeginDate <> MATSEmissions.BeginDate Then
            Return Nothing
        End If

        Dim summaries As SortedList(Of Date, MATSDailySummary) = New SortedList(Of Date, MATSDailySummary)
        ' Date.MinValue makes the first hour open a new day, and the placeholder summary is never
        ' added to the list.
        Dim previousDay As Date = Date.MinValue
        Dim currentSummary As MATSDailySummary = New MATSDailySummary(Date.MinValue)

        For i As Integer = 0 To MATSOpCodes.Count - 1
            Dim tstamp As Date = MATSOpCodes.TimestampForIndex(i)
            Dim opcodevalue As String = MATSOpCodes.GetValue(i)
            Dim value As TermiteDecimalMC = MATSEmissions.GetVMC_DecimalMC(i)
            Dim opCode As MATSStartupShutdownFlagType
            ' IsDefined with a string matches member names exactly, so unknown, numeric or
            ' differently cased text becomes the enum's zero value instead of making Parse
            ' throw. Nothing (an hour the file does not report) would make IsDefined throw.
            If opcodevalue Is Nothing OrElse Not [Enum].IsDefined(GetType(MATSStartupShutdownFlagType), opcodevalue) Then
                opCode = MATSStartupShutdownFlagType.novalue
            Else
                opCode = [Enum].Parse(GetType(MATSStartupShutdownFlagType), opcodevalue)
            End If

            'Create a new day summary if a new day starts.
            If tstamp.Date <> previousDay.Date Then
                previousDay = tstamp.Date
                currentSummary = New MATSDailySummary(previousDay)
                ' SortedList.Add throws on a repeated key, so hours must arrive in time order with
                ' each day's hours kept together.
                summaries.Add(currentSummary.TStamp, currentSummary)
            End If

            ' Hours with a down monitor code, or not reported in the file (official files hold
            ' operating hours only), still open the day but add to no count.
            If opcodevalue IsNot Nothing AndAlso Not MCFunctions.IsMonitorCodeDown(value.MC) Then 'Only count Op hours for days with data; not for down days.
                'AddToOpHours
                currentSummary.Count_of_OpHours += 1

                'Add to HrAvg and ExcHours
                If opCode = MATSStartupShutdownFlagType.Operating AndAlso value.HasValue AndAlso MCFunctions.IsMonitorCodeGood(value.MC) Then
                    currentSummary.Count_of_HourlyAverages += 1
                    If Not currentSummary.Total_of_HourlyAverages.HasValue Then
                        currentSummary.Total_of_HourlyAverages = value.Value
                    Else
                        currentSummary.Total_of_HourlyAverages += value.Value
                    End If
                ElseIf opCode <> MATSStartupShutdownFlagType.Operating Then
                    currentSummary.Count_of_ExcHours += 1

                End If
            End If


        Next

        Return summaries
    End Function
#End Region

#Region "To support new Report Summary DPA's."
    Friend Function MATSSummariesFromReportDPAs(ByVal OpTimes As DPANumeric(Of TermiteDecimal), ByVal MATSOpCodes As DPA(Of MATSStartupShutdownFlagType), ByVal MATSEmissions As DPANumeric(Of TermiteDecimal), ByVal MATSMODCs As DPANumeric(Of TermiteDecimal)) As SortedList(Of Date, MATSDailySummary)
        ' AndAlso binds tighter than OrElse, so this rejects three cases: a missing OpTimes, a
        ' missing companion series when some op time is non-zero, and present series whose counts
        ' or begin dates differ. If companions are missing but every op time is null or zero, it
        ' continues and yields empty day summaries, because no hour passes the op-time test below.
        If OpTimes Is Nothing OrElse (MATSEmissions Is Nothing OrElse MATSMODCs Is Nothing OrElse _
            MATSOpCodes Is Nothing) AndAlso Not OpTimes.AreAllValuesNullOrZero() OrElse _
             (MATSEmissions IsNot Nothing AndAlso MATSMODCs IsNot Nothing AndAlso _
              MATSOpCodes IsNot Nothing) AndAlso _
         (OpTimes.Count <> MATSOpCodes.Count OrElse MATSOpCodes.Count <> MATSEmissions.Count OrElse _
            MATSOpCodes.Count <> MATSMODCs.Count OrElse OpTimes.BeginDate <> MATSOpCodes.BeginDate OrElse _
            MATSOpCodes.BeginDate <> MATSEmissions.BeginDate OrElse MATSOpCodes.BeginDate <> MATSMODCs.BeginDate) Then
            Return Nothing
        End If

        Dim summaries As SortedList(Of Date, MATSDailySummary) = New SortedList(Of Date, MATSDailySummary)
        Dim previousDay As Date = Date.MinValue
        Dim currentSummary As MATSDailySummary = New MATSDailySummary(Date.MinValue)

        For i As Integer = 0 To OpTimes.Count - 1
            Dim tstamp As Date = OpTimes.TimestampForIndex(i)
            Dim value As TermiteDecimal = OpTimes.GetValue_Decimal(i)

            'Create a new day summary if a new day starts.
            If tstamp.Date <> previousDay.Date Then
                previousDay = tstamp.Date
                currentSummary = New MATSDailySummary(previousDay)
                summaries.Add(currentSummary.TStamp, currentSummary)
            End If

            ' Only hours with positive operating time count, and the op code, emission and MODC
            ' series are read only inside this branch.
            If value.GetValueOrDefault > 0 Then
                Dim opCode As MATSStartupShutdownFlagType = MATSOpCodes.GetValue(i)
                Dim val As TermiteDecimal = MATSEmissions.GetValue_Decimal(i)
                Dim modcval As TermiteDecimal = MATSMODCs.GetValue_Decimal(i)

                'AddToOpHours
                currentSummary.Count_of_OpHours += 1

                'Add to HrAvg and ExcHours
                If opCode = MATSStartupShutdownFlagType.Operating AndAlso val.HasValue AndAlso modcval.GetValueOrDefault = Lantarel.Breeze.General.MODCFunctions.MODCEnum.MATS_ValidCalculation36 Then
                    currentSummary.Count_of_HourlyAverages += 1
                    If Not currentSummary.Total_of_HourlyAverages.HasValue Then
                        currentSummary.Total_of_HourlyAverages = val.Value
                    Else
                        currentSummary.Total_of_HourlyAverages += val.Value
                    End If
                ElseIf opCode <> MATSStartupShutdownFlagType.Operating Then
                    currentSummary.Count_of_ExcHours += 1

                End If
            End If


        Next

        Return summaries
    End Function
#End Region

    ''' <summary>
    ''' Pools the hourly totals and counts of every op day in the queue, so the result is weighted
    ''' by hours, not days. For example, a day with total 6 over 3 hours and a day with 4 over 1
    ''' hour give 10 / 4 = 2.5, not the 3 that a mean of daily averages would give.
    ''' </summary>
    Friend Function QueueAverage(ByVal q As Queue(Of MATSDailySummary)) As TermiteDecimalMC
        ' Starts as 0 with noValue, which is what callers get for a null queue or when no op day
        ' has any hourly average.
        Dim eAvg As TermiteDecimalMC = New TermiteDecimalMC(0, MCFunctions.MCEnum.noValue)
        Dim total As Decimal = 0
        Dim count As Long = 0
        If q IsNot Nothing Then
            For Each dailySUM As MATSDailySummary In q
                ' Null entries and days that are not op days are skipped, as are op days whose
                ' total is still Nothing.
                If dailySUM IsNot Nothing AndAlso dailySUM.IsMATSOpDay Then
                    If dailySUM.Total_of_HourlyAverages.HasValue Then
                        total += dailySUM.Total_of_HourlyAverages.Value
                        count += dailySUM.Count_of_HourlyAverages
                    End If
                End If
            Next
        End If
        ' The count check guards the division, so an empty pool never divides by zero and keeps
        ' the noValue result.
        If count > 0 Then
            eAvg.Value = total / count
            eAvg.MC = MCFunctions.MCEnum.Good
        End If
        Return eAvg
    End Function


    ''' <summary>
    ''' Holds one day's counters, which the builders above change through the public setters while
    ''' walking the hours.
    ''' </summary>
    Public Class MATSDailySummary
        Private mDate As Date 'Always midnight boundary.
        Private mTotal_of_HourlyAverages As Nullable(Of Decimal)
        Private mCount_of_HourlyAverages As Integer
        Private mCount_of_OpHours As Integer
        Private mCount_of_ExcHours As Integer

        ''' <summary>
        ''' Hidden so that every summary is created with a date.
        ''' </summary>
        Private Sub New()

        End Sub

        Public Sub New(ByVal tstamp As Date)
            ' Both this constructor and the TStamp setter drop the time of day, which keeps the
            ' list key at midnight.
            mDate = tstamp.Date
        End Sub

        Public Property TStamp() As Date
            Get
                Return mDate
            End Get
            Set(ByVal value As Date)
                mDate = value.Date
            End Set
        End Property

        Public ReadOnly Property IsMATSOpDay() As Boolean
            Get
                ' A day is an op day if it has any hourly average, or some op hours that were not
                ' excluded. For example, 5 op hours with 5 excluded and no averages gives False,
                ' while 5 op hours with 4 excluded gives True even without an average.
                Return mCount_of_HourlyAverages > 0 OrElse (mCount_of_OpHours - mCount_of_ExcHours > 0)
            End Get
        End Property
        ''' <summary>
        ''' Stays Nothing until the first valid hour, so a day with no averages differs from one
        ''' whose averages sum to zero; QueueAverage relies on this to skip such days.
        ''' </summary>
        Public Property Total_of_HourlyAverages() As Nullable(Of Decimal)
            Get
                Return mTotal_of_HourlyAverages
            End Get
            Set(ByVal value As Nullable(Of Decimal))
                mTotal_of_HourlyAverages = value
            End Set
        End Property

        Public Property Count_of_HourlyAverages() As Integer
            Get
                Return mCount_of_HourlyAverages
            End Get
            Set(ByVal value As Integer)
                mCount_of_HourlyAverages = value
            End Set
        End Property

        Public Property Count_of_OpHours() As Integer
            Get
                Return mCount_of_OpHours
            End Get
            Set(ByVal value As Integer)
                mCount_of_OpHours = value
            End Set
        End Property

        Public Property Count_of_ExcHours() As Integer
            Get
                Return mCount_of_ExcHours
            End Get
            Set(ByVal value As Integer)
                mCount_of_ExcHours = value
            End Set
        End Property

    End Class

End Module
