Namespace Lantarel.Common.General


#Region " class DPANumeric(Of T) "
  ' *****************************************************************************************************************************
  '
  ''' <summary>
  ''' A <see cref="DPACyclicBase(Of T)"/> that implements <see cref="IDPANumeric"/>. 
  ''' This class is NOT thread-safe.
  ''' </summary>
  ''' 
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
  Public Class DPANumeric(Of T)
    Inherits DPACyclicBase(Of T)
    Implements ICloneable
    Implements IDPANumeric


#Region "Constructors and Initialization "
    '----------------------------------------------------------------------------------------
    Public Sub New(ByVal description As String, _
                   ByVal firstDateInQuarter As Date, _
                   ByVal key As String)

      ' Call next constructor w/ a 1-hour interval and the default count for the quarter.
      '
      Me.New(description, firstDateInQuarter, _
             CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), _
             New TimeInterval(1, DateInterval.Hour), key)

    End Sub
    Public Sub New(ByVal description As String, _
                   ByVal beginDate As Date, _
                   ByVal count As Int32, _
                   ByVal interval As TimeInterval, _
                   ByVal key As String)

      MyBase.New(description, beginDate, count, interval, key)

      ' Flags are cleared first so that exactly one of them is set after the checks below.
      Me.mIsDataPointTypeDouble = False
      Me.mIsDataPointTypeInteger = False
      Me.mIsDataPointTypeTermiteDecimal = False
      Me.mIsDataPointTypeTermiteDecimalMC = False

      ' Only Double, Int32, TermiteDecimal and TermiteDecimalMC are accepted, and any other T
      ' throws here. Every later method relies on exactly one type flag being True and has no
      ' fallback branch.
      If GetType(T) Is GetType(Double) Then
        Me.mIsDataPointTypeDouble = True

      ElseIf GetType(T) Is GetType(Int32) Then
        Me.mIsDataPointTypeInteger = True

      ElseIf GetType(T) Is GetType(TermiteDecimal) Then
        Me.mIsDataPointTypeTermiteDecimal = True

      ElseIf GetType(T) Is GetType(TermiteDecimalMC) Then
        Me.mIsDataPointTypeTermiteDecimalMC = True

      Else
        Throw New InvalidOperationException(String.Format("Type '{0}' is not supported by '{1}'. [CGL-0049]", GetType(T).FullName, Me.GetType.FullName))
      End If

      ' Debug-only check that the accepted T is a value type, so Array.Copy in Clone copies the
      ' values themselves.
      Debug.Assert(GetType(T).IsValueType, "[CGL-0050]")

    End Sub
#End Region

#Region "Methods and Properties "
    '------------------------------------------------------------------------

    '------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property IsDPANumeric() As Boolean
      Get
        Return True
      End Get
    End Property

    '------------------------------------------------------------------------------------
    Public Overrides Function CloneO(ByVal newKey As String) As IDPA
      Return Me.Clone(newKey)
    End Function
    Public Function Clone() As Object Implements System.ICloneable.Clone
      ' The untyped clone keeps the current key.
      Return Me.Clone(MyBase.mKey)
    End Function
    '------------------------------------------------------------------------------------
    Public Function Clone(ByVal newKey As String) As DPANumeric(Of T)
      Dim newDPA As New DPANumeric(Of T)(mDescription, mBeginDate, mCount, mInterval, newKey)

      If mDataPoints IsNot Nothing Then
        ' The first point decides how the whole array is copied; if it is ICloneable, every point
        ' is cast and cloned.
        If TypeOf mDataPoints(0) Is ICloneable Then
          For i As Int32 = 0 To mCount - 1
            newDPA.mDataPoints(i) = DirectCast(Me.mDataPoints(i), ICloneable).Clone()
          Next
        Else
          Array.Copy(Me.mDataPoints, newDPA.mDataPoints, mCount)
        End If
      End If

      Return newDPA
    End Function
    '------------------------------------------------------------------------------------
    Public Sub CopyFrom(ByVal sourceDPA As DPANumeric(Of T))
      ' Copies data points from the source data points to this collection.
      '
      If sourceDPA.BeginDate < Me.BeginDate OrElse sourceDPA.EndDate > Me.EndDate Then
        ' Equal begin or end dates pass; only a source extending past either end throws.
        Throw New ArgumentException("Can't copy data from source DPA that is outside the date/time range of the destination DPA. [BOD-0061]")
      End If

      If Me.Interval = sourceDPA.Interval Then
        ' If sampling interval is the same, perform fast copy, grab chunk from data point array
        ' and copy in one operation.
        ' 
        Dim startIndex As Int32 = IndexForTimestamp(sourceDPA.BeginDate)
        ' One block copy of sourceDPA.Count points, starting where the source's begin date falls
        ' in this array.
        Array.Copy(sourceDPA.mDataPoints, 0, mDataPoints, startIndex, sourceDPA.Count)

      Else
        ' If sampling interval is different (different values in n1 for example), then 
        ' data point values must be assigned individually since values are not contiguous
        ' in the data point array.  For example, in N1, if the source DPA has 1 minute data
        ' points and this DPA has 15 minute data points, the values for minutes 1,2,3, and 4 
        ' in each hour must be assigned to minute 0 of each hour.
        ' 
        For srcDPtIX As Int32 = 0 To sourceDPA.Count - 1
          ' Later source points mapped to the same destination index overwrite earlier ones.
          Dim destDPtIX As Int32 = Me.IndexForTimestamp(sourceDPA.TimestampForIndex(srcDPtIX))
          Me.mDataPoints(destDPtIX) = sourceDPA.mDataPoints(srcDPtIX)
        Next
      End If

    End Sub
    '------------------------------------------------------------------------------------
    Public Function AreAllValuesNullOrZero() As Boolean _
    Implements IDPANumeric.AreAllValuesNullOrZero
      ' -- Test all values in the array, return false if any value is not null or zero.
      If Me.mIsDataPointTypeDouble Then
        ' The Double flag is only set when T is Double, so this array cast cannot fail.
        Dim dditems As Double() = DirectCast(Me.mDataPoints, Double())

        For dIndex As Int32 = 0 To Me.mCount - 1
          If dditems(dIndex) <> 0 Then
            Return False
          End If
        Next

      ElseIf Me.mIsDataPointTypeInteger Then
        Dim iditems As Int32() = DirectCast(Me.mDataPoints, Int32())

        For iIndex As Int32 = 0 To Me.mCount - 1
          If iditems(iIndex) <> 0 Then
            Return False
          End If
        Next

      ElseIf Me.mIsDataPointTypeTermiteDecimal Then
        Dim tditems As TermiteDecimal() = DirectCast(Me.mDataPoints, TermiteDecimal())

        For tIndex As Int32 = 0 To Me.mCount - 1
          If tditems(tIndex).ValueOrZero <> 0D Then
            Return False
          End If
        Next

      ElseIf Me.mIsDataPointTypeTermiteDecimalMC Then
        Dim tditems As TermiteDecimalMC() = DirectCast(Me.mDataPoints, TermiteDecimalMC())

        For tIndex As Int32 = 0 To Me.mCount - 1
          If tditems(tIndex).ValueOrZero <> 0D Then
            Return False
          End If
        Next
      End If

      ' Also reached when the series has no points, so an empty series counts as all zero.
      Return True
    End Function
    Public Function IsAnyValueNonZero() As Boolean _
    Implements IDPANumeric.IsAnyValueNonZero
      Return Not Me.AreAllValuesNullOrZero()
    End Function
    Public Function GetValue_Decimal(ByVal tstamp As Date) As TermiteDecimal _
      Implements IDPANumeric.GetValue
      ' Maps the timestamp to its index and reads through the index overload.
      Return GetValue_Decimal(IndexForTimestamp(tstamp))
    End Function
    Public Function GetValue_Decimal(ByVal index As Int32) As TermiteDecimal _
    Implements IDPANumeric.GetValue
      Dim value As TermiteDecimal

      If Me.mIsDataPointTypeDouble Then
        ' The Decimal constructor throws OverflowException for NaN, infinity or values beyond the
        ' Decimal range. It keeps at most 15 significant digits of the Double.
        value = New Decimal(DirectCast(Me.mDataPoints(index), Double))

      ElseIf Me.mIsDataPointTypeInteger Then
        value = New Decimal(DirectCast(Me.mDataPoints(index), Int32))

      ElseIf Me.mIsDataPointTypeTermiteDecimal Then
        value = DirectCast(Me.mDataPoints(index), TermiteDecimal)

      ElseIf Me.mIsDataPointTypeTermiteDecimalMC Then
        value = DirectCast(Me.mDataPoints(index), TermiteDecimalMC)
      End If

      ' The constructor guarantees that one branch above assigned value.
      Return value
    End Function
    Public Function GetVMC_DecimalMC(ByVal tstamp As Date) As TermiteDecimalMC _
    Implements IDPANumeric.GetVMC
      Return GetVMC_DecimalMC(IndexForTimestamp(tstamp))
    End Function
    Public Function GetVMC_DecimalMC(ByVal index As Int32) As TermiteDecimalMC _
    Implements IDPANumeric.GetVMC
      Dim value As TermiteDecimalMC

      If Me.mIsDataPointTypeDouble Then
        ' Same Double-to-Decimal limits as in GetValue_Decimal.
        value = New Decimal(DirectCast(Me.mDataPoints(index), Double))

      ElseIf Me.mIsDataPointTypeInteger Then
        value = New Decimal(DirectCast(Me.mDataPoints(index), Int32))

      ElseIf Me.mIsDataPointTypeTermiteDecimal Then
        value = DirectCast(Me.mDataPoints(index), TermiteDecimal)

      ElseIf Me.mIsDataPointTypeTermiteDecimalMC Then
        value = DirectCast(Me.mDataPoints(index), TermiteDecimalMC)
      End If

      Return value
    End Function
    Public Sub RoundAllValues() Implements IDPANumeric.RoundAllValues
      ' With no rounding digits set, values stay as they are.
      If Me.mRoundingDigits IsNot Nothing Then
        RoundAllValues(Me.mRoundingDigits.Value)
      End If
    End Sub
    ''' <summary>
    ''' Int32 points have no branch because they are already whole; they are left unchanged.
    ''' </summary>
    Public Sub RoundAllValues(ByVal digits As Int32) Implements IDPANumeric.RoundAllValues
      ' -- Set value of each of the items in the data point array to the rounded value.

      If Me.mIsDataPointTypeDouble Then
        Dim ditems As Double() = DirectCast(Me.mDataPoints, Double())

        For i As Int32 = 0 To Me.mCount - 1
          ' For Double, digits outside 0 to 15 make Math.Round throw. AwayFromZero turns 0.125 at
          ' 2 digits into 0.13 instead of 0.12.
          ditems(i) = System.Math.Round(ditems(i), digits, MidpointRounding.AwayFromZero)
        Next

      ElseIf Me.mIsDataPointTypeTermiteDecimal Then
        Dim tditems As TermiteDecimal() = DirectCast(Me.mDataPoints, TermiteDecimal())

        For i As Int32 = 0 To Me.mCount - 1
          ' Null and zero points are left untouched; the others are rounded in place in the array.
          If Not tditems(i).IsNullOrZero Then
            tditems(i).Value = System.Math.Round(tditems(i).Value, digits, MidpointRounding.AwayFromZero)
          End If
        Next

      ElseIf Me.mIsDataPointTypeTermiteDecimalMC Then
        Dim tditems As TermiteDecimalMC() = DirectCast(Me.mDataPoints, TermiteDecimalMC())

        For i As Int32 = 0 To Me.mCount - 1
          If Not tditems(i).IsNullOrZero Then
            tditems(i).Value = System.Math.Round(tditems(i).Value, digits, MidpointRounding.AwayFromZero)
          End If
        Next
      End If
    End Sub
    ''' <summary>
    ''' Nothing leaves the parameterless RoundAllValues without effect.
    ''' </summary>
    Public Property RoundingDigits() As Nullable(Of Int32) Implements IDPANumeric.RoundingDigits
      Get
        Return Me.mRoundingDigits
      End Get
      Set(ByVal newValue As Nullable(Of Int32))
        mRoundingDigits = newValue
      End Set
    End Property
    ''' <summary>
    ''' Maps a numeric format string to a digit count. "0.0000" gives 4 and "0" gives 0. "1.05"
    ''' gives 1, because counting stops at the first character after the point that is not "0". An
    ''' empty string clears rounding, and a non-numeric string leaves the current setting unchanged.
    ''' </summary>
    Public Sub SetRoundingDigits(ByVal formatString As String) _
    Implements IDPANumeric.SetRoundingDigits

      If String.IsNullOrEmpty(formatString) Then
        mRoundingDigits = Nothing

      ElseIf IsNumeric(formatString) Then
        ' Format string like '0.0000'
        mRoundingDigits = 0

        Dim decPtIdx As Int32 = formatString.IndexOf("."c)
        If decPtIdx >= 0 Then
          ' Format string contains a decimal point position, compute round amount. Round
          ' amount is simply the number of zeros to the right of the decimal point.
          '
          For i As Int32 = decPtIdx + 1 To formatString.Length - 1
            If formatString(i) = "0"c Then
              mRoundingDigits = mRoundingDigits.Value + 1
            Else
              Exit For
            End If
          Next
        End If
      End If
    End Sub
    Public Sub SetValue(ByVal tstamp As Date, ByVal value As TermiteDecimal)
      SetValueN(Me.IndexForTimestamp(tstamp), value)
    End Sub
    Public Sub SetValueN(ByVal index As Int32, ByVal value As TermiteDecimal)
      If Me.mIsDataPointTypeDouble Then
        ' The value passes through Object because a Double cannot be cast straight to the generic
        ' T; the type flag makes the final cast valid.
        mDataPoints(index) = DirectCast(CObj(Convert.ToDouble(value)), T)

      ElseIf Me.mIsDataPointTypeInteger Then
        mDataPoints(index) = DirectCast(CObj(Convert.ToInt32(value)), T)

      ElseIf Me.mIsDataPointTypeTermiteDecimal Then
        mDataPoints(index) = DirectCast(CObj(value), T)

      ElseIf Me.mIsDataPointTypeTermiteDecimalMC Then
        mDataPoints(index) = DirectCast(CObj(CType(value, TermiteDecimalMC)), T)
      End If
    End Sub 'SetValueN(Int32, TermiteDecimal)
    ''' <summary>
    ''' Routes IDPANumeric.SetValue to SetValueN, so the public index overload keeps that name.
    ''' </summary>
    Private Sub IDPANumeric_SetValue(ByVal index As Integer, ByVal value As TermiteDecimal) Implements IDPANumeric.SetValue
      Me.SetValueN(index, value)
    End Sub
    Public Sub SetVMC(ByVal tstamp As Date, ByVal value As TermiteDecimalMC) _
    Implements IDPANumeric.SetVMC
      SetVMC(IndexForTimestamp(tstamp), value)
    End Sub
    Public Sub SetVMC(ByVal index As Int32, ByVal value As TermiteDecimalMC) _
    Implements IDPANumeric.SetVMC
      If Me.mIsDataPointTypeDouble Then
        mDataPoints(index) = DirectCast(CObj(Convert.ToDouble(value)), T)

      ElseIf Me.mIsDataPointTypeInteger Then
        mDataPoints(index) = DirectCast(CObj(Convert.ToInt32(value)), T)

      ElseIf Me.mIsDataPointTypeTermiteDecimal Then
        mDataPoints(index) = DirectCast(CObj(CType(value, TermiteDecimal)), T)

      ElseIf Me.mIsDataPointTypeTermiteDecimalMC Then
        mDataPoints(index) = DirectCast(CObj(value), T)
      End If
    End Sub
#End Region

  End Class ' class DPANumeric(Of T)
#End Region

End Namespace
