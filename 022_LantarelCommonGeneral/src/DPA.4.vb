Namespace Lantarel.Common.General
''' <summary>
''' DataPoint Array variable-size data structure for storing values
''' </summary>
''' <remarks></remarks>
Public Class DPA(Of T)
    Inherits DPACyclicBase(Of T)
    Implements ICloneable

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="description"></param>
    ''' <param name="firstDateInQuarter"></param>
    ''' <param name="key"></param>
    ''' <remarks></remarks>
    Sub New(ByVal description As String, ByVal firstDateInQuarter As DateTime, ByVal key As String)
        ' Default shape is one slot per hour of the quarter that starts at firstDateInQuarter.
        Me.New(description, firstDateInQuarter, CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), New TimeInterval(1, DateInterval.Hour), key)


    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="beginDate"></param>
    ''' <param name="count"></param>
    ''' <param name="interval"></param>
    ''' <remarks></remarks>
    Sub New(ByVal description As String, ByVal beginDate As DateTime, ByVal count As Integer, ByVal interval As TimeInterval, ByVal key As String)
        MyBase.New(description, beginDate, count, interval, key)
    End Sub

    ''' <summary>
    ''' Returns false to indicate this DPA is not a DPANumeric (and can't be cast to DPANumeric)
    ''' </summary>
    Overrides ReadOnly Property IsDPANumeric() As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Overridden from IDPA
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CloneO(ByVal newKey As String) As IDPA
        Return Clone(newKey)
    End Function

    ''' <summary>
    ''' Overridden from ICloneable
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Clone() As Object Implements System.ICloneable.Clone
        Return Clone(mKey)
    End Function


    ''' <summary>
    ''' Creates a clone of the current DPA object.  If type T implements ICloneable, the underlying datapoints are cloned.
    ''' If T does not implement ICloneable, the underlying datapoints are NOT cloned.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Clone(ByVal newKey As String) As DPA(Of T)
        ' The new series gets the same period, count and interval, so indexes line up one to one
        ' with this one.
        Dim newDPA As New DPA(Of T)(mDescription, mBeginDate, mCount, mInterval, newKey)
        If mDataPoints IsNot Nothing Then
            ' The first element decides the path. If it is Nothing, each element's own type decides.
            If TypeOf (mDataPoints(0)) Is ICloneable OrElse mDataPoints(0) Is Nothing Then
                For i As Integer = 0 To mCount - 1
                    If TypeOf (mDataPoints(i)) Is ICloneable Then
                        newDPA.mDataPoints(i) = CType(DirectCast(mDataPoints(i), ICloneable).Clone, T) 'Note: Cloning happens here
                    Else
                        newDPA.mDataPoints(i) = mDataPoints(i)
                    End If
                Next
            Else
                Array.Copy(mDataPoints, newDPA.mDataPoints, mCount)
            End If
        End If

        Return newDPA
    End Function

    ''' <summary>
    ''' Copies datapoints into the current time period from a different DPA of the same type.  
    ''' Handles case where sourceDPA has same time interval or different time interval.
    ''' </summary>
    ''' <param name="sourceDPA"></param>
    ''' <remarks></remarks>
    Public Sub CopyFrom(ByVal sourceDPA As DPA(Of T))

        ' The source must lie wholly inside this series. A source that starts earlier or ends
        ' later is rejected before any datapoint is changed.
        If sourceDPA.BeginDate >= Me.BeginDate AndAlso sourceDPA.EndDate <= Me.EndDate Then
            '-- OK to copy from this source DPA

        Else
            Throw New ArgumentException("Can't copy data from source DPA that is outside the date/time range of the destination DPA. [CGL-0060]")
        End If

        ' With equal intervals the source is one contiguous block, so it is copied in one step
        ' starting at the slot for its first timestamp.
        If Me.Interval = sourceDPA.Interval Then
            Dim newstart As Integer = Me.IndexForTimestamp(sourceDPA.BeginDate)
            Array.Copy(sourceDPA.mDataPoints, 0, Me.mDataPoints, newstart, sourceDPA.Count)
        Else
            Dim destIndex As Integer
            ' With different intervals each source point is placed by its own timestamp. If
            ' several source timestamps map to the same destination index, the later one
            ' overwrites the earlier.
            For i As Integer = 0 To sourceDPA.Count - 1
                destIndex = Me.IndexForTimestamp(sourceDPA.TimestampForIndex(i))
                Me.mDataPoints(destIndex) = sourceDPA.mDataPoints(i)
            Next
        End If
    End Sub

End Class

End Namespace
