Namespace Lantarel.Common.General
    ''' <summary>
    ''' Base of the cyclic DPAs (DPA and DPANumeric): one data point per interval step, from the
    ''' begin date on. The point at index I belongs to the timestamp BeginDate + I * Interval.
    ''' </summary>
    ''' <typeparam name="T">Type of data point.</typeparam>
    Public MustInherit Class DPACyclicBase(Of T)
        Implements IDPA

        Protected mDataPoints() As T
        Protected mKey As String
        Protected mDescription As String
        Protected mBeginDate As Date
        Protected mCount As Integer
        Protected mInterval As TimeInterval
        Protected mRoundingDigits As Nullable(Of Integer)

        Protected Sub New(ByVal description As String, ByVal beginDate As Date, ByVal count As Integer, ByVal interval As TimeInterval, ByVal key As String)
            mDescription = description
            mBeginDate = beginDate
            mCount = count
            mInterval = interval
            mKey = key
            ' ReDim takes the upper bound, so count - 1 gives count elements, and a count of 0
            ' gives an empty array.
            ReDim mDataPoints(count - 1)
        End Sub

#Region "Properties"

        Public MustOverride ReadOnly Property IsDPANumeric() As Boolean Implements IDPA.IsDPANumeric

        Public ReadOnly Property Key() As String Implements IDPA.Key
            Get
                Return mKey
            End Get
        End Property

        Public ReadOnly Property Description() As String Implements IDPA.Description
            Get
                Return mDescription
            End Get
        End Property

        Public ReadOnly Property BeginDate() As Date Implements IDPA.BeginDate
            Get
                Return mBeginDate
            End Get
        End Property

        ''' <summary>
        ''' The timestamp of the last data point.
        ''' </summary>
        Public ReadOnly Property EndDate() As Date Implements IDPA.EndDate
            Get
                ' Derived from the count rather than stored, so it is the timestamp of index Count
                ' - 1.
                Return TimestampForIndex(mCount - 1)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer Implements IDPA.Count
            Get
                Return mCount
            End Get
        End Property

        Public ReadOnly Property Interval() As TimeInterval Implements IDPA.Interval
            Get
                Return mInterval
            End Get
        End Property

        Public ReadOnly Property DataPointContinuityType() As DataContinuity Implements IDPA.DataPointContinuityType
            Get
                Return DataContinuity.Cyclic
            End Get
        End Property

        Public ReadOnly Property DataPointType() As Type Implements IDPA.DataPointType
            Get
                Return GetType(T)
            End Get
        End Property

        Public ReadOnly Property IsDataPointTypeIMonitorCode() As Boolean Implements IDPA.IsDataPointTypeIMonitorCode
            Get
                ' True when T is IMonitorCode itself or a type that implements it, which is when
                ' GetMC and SetMC can reach a code.
                Return GetType(IMonitorCode).IsAssignableFrom(GetType(T))
            End Get
        End Property

        ''' <summary>
        ''' Returns the backing array itself, not a copy, so writing through this IList changes the
        ''' points.
        ''' </summary>
        Public ReadOnly Property Values() As System.Collections.IList Implements IDPA.Values
            Get
                Return mDataPoints
            End Get
        End Property

        Public ReadOnly Property Timestamps() As IList(Of Date) Implements IDPA.Timestamps
            Get
                ' The list is built anew on each call from TimestampForIndex, so it costs one
                ' DateAdd per point.
                Dim List As New List(Of Date)(mCount)
                For I As Integer = 0 To mCount - 1
                    List.Add(TimestampForIndex(I))
                Next I
                Return List.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' Each point runs from its own timestamp to the next one.
        ''' </summary>
        Public ReadOnly Property TimestampPairs() As IList(Of DataPointTimestamps) Implements IDPA.TimestampPairs
            Get
                Dim List As New List(Of DataPointTimestamps)(mCount)
                For I As Integer = 0 To mCount - 1
                    ' The last pair ends at TimestampForIndex(Count), one interval after EndDate.
                    List.Add(New DataPointTimestamps With {.BeginDate = TimestampForIndex(I), .EndDate = TimestampForIndex(I + 1)})
                Next I
                Return List
            End Get
        End Property

#End Region

#Region "Timestamps"

        ''' <summary>
        ''' Returns the index of the point whose interval holds tstamp; negative before the begin
        ''' date and Count or more after the last point.
        ''' </summary>
        Public Function IndexForTimestamp(ByVal tstamp As Date) As Integer Implements IDPA.IndexForTimestamp
            ' Whole units are divided by the interval length. For example, with 15-minute steps
            ' from 00:00, 00:37 gives 37 units, and 37 \ 15 gives index 2, the 00:30 point.
            ' Clamping to the Integer range keeps CInt from overflowing for far-off dates.
            Return CInt(Math.Max(Integer.MinValue, Math.Min(Integer.MaxValue, StepsFromBegin(tstamp) \ mInterval.IntervalLength)))
        End Function

        Public Function TimestampForIndex(ByVal index As Integer) As Date Implements IDPA.TimestampForIndex
            ' Each timestamp is added from the begin date in one step, not step by step. A monthly
            ' DPA that begins on 31 January therefore gets the last day of February for index 1
            ' and 31 March for index 2, because DateAdd clamps the day.
            Return DateAdd(mInterval.IntervalType, CDbl(index) * mInterval.IntervalLength, mBeginDate)
        End Function

        ''' <summary>
        ''' Whole interval units (not lengths) from the begin date to tstamp, rounded down.
        ''' </summary>
        Private Function StepsFromBegin(ByVal tstamp As Date) As Long
            Select Case mInterval.IntervalType
                Case DateInterval.Month, DateInterval.Year
                    ' Counts calendar months between the two dates, ignoring the day and time for
                    ' now.
                    Dim Months As Long = (tstamp.Year - mBeginDate.Year) * 12L + (tstamp.Month - mBeginDate.Month)
                    ' Steps back one month when tstamp comes before the day and time of the begin
                    ' date in that month. For example, a begin of 15 Jan and a tstamp of 10 Mar
                    ' give 2, and then 1.
                    If tstamp < mBeginDate.AddMonths(CInt(Months)) Then Months -= 1
                    ' Year intervals reuse the month count. Dividing by 12 as a Double and
                    ' flooring rounds negative counts down, so -1 month gives -1 year.
                    Return If(mInterval.IntervalType = DateInterval.Year, CLng(Math.Floor(Months / 12)), Months)
                Case Else
                    ' Measures one unit as the ticks DateAdd adds to Date.MinValue; one Hour gives
                    ' 36,000,000,000 ticks.
                    Dim UnitTicks As Long = DateAdd(mInterval.IntervalType, 1, Date.MinValue).Ticks
                    ' Flooring rather than truncating makes a time just before the begin date
                    ' count as -1. For example, half an hour before the begin date gives -0.5
                    ' hour, and flooring gives -1.
                    Return CLng(Math.Floor((tstamp.Ticks - mBeginDate.Ticks) / CDbl(UnitTicks)))
            End Select
        End Function

#End Region

#Region "Values"

        Public Function GetValue(ByVal index As Integer) As T
            ' There is no range check here. An index outside 0 to Count - 1 throws from the array.
            Return mDataPoints(index)
        End Function

        Public Function GetValue(ByVal tstamp As Date) As T
            ' A timestamp outside the DPA gives an index outside the array, which throws.
            Return mDataPoints(IndexForTimestamp(tstamp))
        End Function

        Public Sub SetValue(ByVal index As Integer, ByVal value As T)
            mDataPoints(index) = value
        End Sub

        Public Sub SetValue(ByVal tstamp As Date, ByVal value As T)
            mDataPoints(IndexForTimestamp(tstamp)) = value
        End Sub

        ''' <summary>
        ''' Sets the same value in every point; with cloneValue each point gets its own clone of a
        ''' cloneable value.
        ''' </summary>
        Public Sub SetAllValues(ByVal value As T, Optional ByVal cloneValue As Boolean = False)
            For I As Integer = 0 To mCount - 1
                ' ValueToSet runs once per point, so with cloneValue each point gets a separate
                ' clone. Without it, a reference-type value is shared by all points.
                mDataPoints(I) = ValueToSet(value, cloneValue)
            Next I
        End Sub

        ''' <summary>
        ''' Sets the value from firstTStamp through lastTStamp; the part of the range outside this
        ''' DPA is left out.
        ''' </summary>
        Public Sub SetValues(ByVal firstTStamp As Date, ByVal lastTStamp As Date, ByVal value As T, Optional ByVal cloneValue As Boolean = False)
            ' Both ends are clamped to the array. A range that lies wholly outside the DPA, or
            ' whose last timestamp comes before its first, leaves First greater than Last, so
            ' nothing is set. For example, 24 hourly points from 00:00 with a range of 22:00
            ' through 03:00 the next day set indexes 22 and 23.
            Dim First As Integer = Math.Max(0, IndexForTimestamp(firstTStamp))
            Dim Last As Integer = Math.Min(mCount - 1, IndexForTimestamp(lastTStamp))
            For I As Integer = First To Last
                mDataPoints(I) = ValueToSet(value, cloneValue)
            Next I
        End Sub

        Private Shared Function ValueToSet(ByVal value As T, ByVal cloneValue As Boolean) As T
            ' Values that are not ICloneable, Nothing included, are stored as given even when
            ' cloneValue is set.
            If cloneValue AndAlso TypeOf value Is System.ICloneable Then
                Return CType(DirectCast(value, System.ICloneable).Clone(), T)
            End If
            Return value
        End Function

        Public Sub ClearAllValues() Implements IDPA.ClearAllValues
            ' Resets each point to the default of T, which is Nothing for reference types and zero
            ' for numeric structures.
            System.Array.Clear(mDataPoints, 0, mCount)
        End Sub

        ''' <summary>
        ''' Compares every point with point 0 through Object.Equals, so T's own Equals decides. A
        ''' count of 0 or 1 gives True.
        ''' </summary>
        Public Function AreAllValuesTheSame() As Boolean Implements IDPA.AreAllValuesTheSame
            For I As Integer = 1 To mCount - 1
                If Not Object.Equals(mDataPoints(I), mDataPoints(0)) Then Return False
            Next I
            Return True
        End Function

        Public Function AreAllValuesNothing() As Boolean Implements IDPA.AreAllValuesNothing
            For I As Integer = 0 To mCount - 1
                ' A point counts as empty when it is Nothing or equals the default of T. For an
                ' Integer DPA, 0 therefore counts as nothing.
                If Not Object.Equals(mDataPoints(I), Nothing) AndAlso Not Object.Equals(mDataPoints(I), CType(Nothing, T)) Then Return False
            Next I
            Return True
        End Function

#End Region

#Region "Monitor codes"

        ''' <summary>
        ''' The monitor code of a point that holds an IMonitorCode; MC_Normal for any other point.
        ''' </summary>
        Public Function GetMC(ByVal index As Integer) As MCFunctions.MCEnum Implements IDPA.GetMC
            ' Boxing lets the TypeOf test work for any T, structures included.
            Dim Value As Object = mDataPoints(index)
            If TypeOf Value Is IMonitorCode Then Return DirectCast(Value, IMonitorCode).MC
            Return MCFunctions.MCEnum.MC_Normal
        End Function

        Public Function GetMC(ByVal tstamp As Date) As MCFunctions.MCEnum Implements IDPA.GetMC
            Return GetMC(IndexForTimestamp(tstamp))
        End Function

        Public Sub SetMC(ByVal index As Integer, ByVal mc As MCFunctions.MCEnum) Implements IDPA.SetMC
            ' Boxed so that a structure point is changed and stored back.
            Dim Value As Object = mDataPoints(index)
            ' Nothing fails the TypeOf test, so empty points and points without a monitor code are
            ' left unchanged.
            If TypeOf Value Is IMonitorCode Then
                DirectCast(Value, IMonitorCode).MC = mc
                mDataPoints(index) = DirectCast(Value, T)
            End If
        End Sub

        Public Sub SetMC(ByVal tstamp As Date, ByVal mc As MCFunctions.MCEnum) Implements IDPA.SetMC
            SetMC(IndexForTimestamp(tstamp), mc)
        End Sub

        Public Sub SetAllMCs(ByVal mc As MCFunctions.MCEnum) Implements IDPA.SetAllMCs
            ' Follows the same rule as SetMC, point by point, so only points that hold an
            ' IMonitorCode change.
            For I As Integer = 0 To mCount - 1
                SetMC(I, mc)
            Next I
        End Sub

#End Region

#Region "IDPA"

        ''' <summary>
        ''' IDPA.Clone forwards here, so each derived class supplies the copy under the new key.
        ''' </summary>
        Public MustOverride Function CloneO(ByVal newKey As String) As IDPA

        Private Function IDPA_Clone(ByVal newKey As String) As IDPA Implements IDPA.Clone
            Return CloneO(newKey)
        End Function

        Private Function IDPA_GetValue(ByVal index As Integer) As Object Implements IDPA.GetValue
            ' Results are boxed for callers that go through the untyped IDPA interface.
            Return GetValue(index)
        End Function

        Private Function IDPA_GetValue(ByVal tstamp As Date) As Object Implements IDPA.GetValue
            Return GetValue(tstamp)
        End Function

        Private Sub IDPA_SetValue(ByVal index As Integer, ByVal value As Object) Implements IDPA.SetValue
            ' LateCType applies the language conversions at run time, so an Integer can be stored
            ' in a TermiteDecimal DPA. A value with no conversion to T throws.
            SetValue(index, LateCType(Of T)(value))
        End Sub

        Private Sub IDPA_SetValue(ByVal tstamp As Date, ByVal value As Object) Implements IDPA.SetValue
            SetValue(tstamp, LateCType(Of T)(value))
        End Sub

        Private Sub IDPA_SetAllValues(ByVal value As Object, ByVal cloneValue As Boolean) Implements IDPA.SetAllValues
            SetAllValues(LateCType(Of T)(value), cloneValue)
        End Sub

        Private Sub IDPA_SetValues(ByVal firstTStamp As Date, ByVal lastTStamp As Date, ByVal value As Object, ByVal cloneValue As Boolean) Implements IDPA.SetValues
            SetValues(firstTStamp, lastTStamp, LateCType(Of T)(value), cloneValue)
        End Sub

#End Region

    End Class
End Namespace
