Namespace Lantarel.Common.General

#Region " class DPA(Of T as ICopyable(Of T) ) "

  '************************************************************************************************
  ''' <summary>
  ''' A <see cref="DPACyclicBase(Of T)"/> that implements <see cref="IDPA"/>. 
  ''' This class is NOT thread-safe.
  ''' </summary>
  ''' <typeparam name="T"> The type of each data point. </typeparam>
  ''' 
  ''' <remarks>
  ''' DPAs hold collections of data point values, one for each hour or minute (etc...).  Each
  ''' DPA has a begin date and a time interval, and all the data points are assigned to times implied
  ''' by the begin date and offsets thereafter determined by the interval: if the interval is 1 hour,
  ''' the first data point would be assigned to the begin date, the second data point would be 
  ''' assigned to 1 hour after begin date, the third to 2 hours after begin date, etc...
  ''' <para>
  ''' To simplify the task of coding BOD calculation logic, each DPA has a specific interval and that
  ''' interval cannot be changed.  This means one should use a different DPA for each interval 
  ''' needed.
  ''' </para>
  ''' </remarks>
  ''' 
  Public Class DPA(Of T)
    Inherits DPACyclicBase(Of T)
    Implements ICloneable

#Region "Constructors and Initialization "
    '----------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------
    Public Sub New(ByVal description As String, _
                              ByVal firstDateInQuarter As Date, _
                              ByVal key As String)

      ' Call next constructor w/ a 1-hour interval and the default count for the quarter.
      '
      Me.New(description, firstDateInQuarter, _
             CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), _
             New TimeInterval(1, DateInterval.Hour), key)

    End Sub
    '************************************************************************************
    Public Sub New(ByVal description As String, _
                              ByVal beginDate As Date, _
                              ByVal count As Int32, _
                              ByVal interval As TimeInterval, _
                              ByVal key As String)

      MyBase.New(description, beginDate, count, interval, key)

    End Sub
#End Region

    Public Overrides ReadOnly Property IsDPANumeric() As Boolean
      Get
        ' Marks this as a general, non-numeric series; DPANumeric returns True.
        Return False
      End Get
    End Property

    '****************************************************************************************
    Public Overrides Function CloneO(ByVal newKey As String) As IDPA
      Return Me.Clone(newKey)
    End Function
    Public Function Clone() As Object Implements ICloneable.Clone
      ' The untyped clone keeps the current key.
      Return Me.Clone(MyBase.mKey)
    End Function

    '************************************************************************************
    Public Function Clone(ByVal newKey As String) As DPA(Of T)
      ' The clone keeps description, begin date, count and interval; only the key can differ.
      Dim newDPA As New DPA(Of T)(mDescription, mBeginDate, mCount, mInterval, newKey)

      If mDataPoints IsNot Nothing Then
        ' All points are copied first; then each point that is ICloneable is replaced by its own
        ' clone. Points that are Nothing or not cloneable keep the copied value.
        Array.Copy(Me.mDataPoints, newDPA.mDataPoints, mCount)
        For i As Int32 = 0 To mCount - 1
          If TypeOf Me.mDataPoints(i) Is ICloneable Then
            newDPA.mDataPoints(i) = DirectCast(Me.mDataPoints(i), ICloneable).Clone()
          End If
        Next
      End If

      Return newDPA

    End Function
    '****************************************************************************************
    Public Sub CopyFrom(ByVal sourceDPA As DPA(Of T))
      ' Copies data points from the source data points to this collection.
      '
      If sourceDPA.BeginDate < Me.BeginDate OrElse sourceDPA.EndDate > Me.EndDate Then
        ' The source must lie wholly within this DPA's range. Equal begin or end dates are
        ' allowed.
        Throw New ArgumentException("Can't copy data from source DPA that is outside the date/time range of the destination DPA. [CGL-0060]")
      End If

      If Me.Interval = sourceDPA.Interval Then
        ' If sampling interval is the same, perform fast copy, grab chunk from data point array
        ' and copy in one operation.
        ' 
        Dim startIndex As Int32 = IndexForTimestamp(sourceDPA.BeginDate)
        ' Equal intervals make the source points contiguous here, so one block starting at the
        ' index of the source's begin date holds all of them.
        Array.Copy(sourceDPA.mDataPoints, 0, mDataPoints, startIndex, sourceDPA.Count)

      Else
        ' If sampling interval is different (different values in n1 for example), then 
        ' data point values must be assigned individually since values are not contiguous
        ' in the data point array.  For example, in N1, if the source DPA has 1 minute data
        ' points and this DPA has 15 minute data points, the values for minutes 1,2,3, and 4 
        ' in each hour must be assigned to minute 0 of each hour.
        ' 
        For srcDPtIX As Int32 = 0 To sourceDPA.Count - 1
          ' Several source points can map to one destination index. The loop runs in source order,
          ' so the last source point written to a slot is the one kept.
          Dim destDPtIX As Int32 = Me.IndexForTimestamp(sourceDPA.TimestampForIndex(srcDPtIX))
          Me.mDataPoints(destDPtIX) = sourceDPA.mDataPoints(srcDPtIX)
        Next
      End If

    End Sub

  End Class ' DPA(Of T as ICopyable(Of T))
#End Region

End Namespace
