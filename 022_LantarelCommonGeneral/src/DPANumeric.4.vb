Namespace Lantarel.Common.General
''' <summary>
''' Subclass of DPA for storing numeric values that support math operations and other numeric type features
''' </summary>
''' <remarks></remarks>
Public Class DPANumeric(Of T)
    Inherits DPACyclicBase(Of T)
    Implements System.ICloneable
    Implements IDPANumeric

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="description"></param>
    ''' <param name="firstDateInQuarter"></param>
    ''' <param name="key"></param>
    ''' <remarks></remarks>
    Sub New(ByVal description As String, ByVal firstDateInQuarter As DateTime, ByVal key As String)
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

        ' Exactly one of these flags ends up True. Every other method branches on them instead of
        ' testing GetType(T) again.
        mIsDataPointTypeDouble = False
        mIsDataPointTypeInteger = False
        mIsDataPointTypeTermiteDecimal = False
        mIsDataPointTypeTermiteDecimalMC = False

        '-- Is the actual datapoint type supported by this DPA class?
        If GetType(T) Is GetType(Double) Then
            mIsDataPointTypeDouble = True
        ElseIf GetType(T) Is GetType(Integer) Then
            mIsDataPointTypeInteger = True
        ElseIf GetType(T) Is GetType(TermiteDecimal) Then
            mIsDataPointTypeTermiteDecimal = True
        ElseIf GetType(T) Is GetType(TermiteDecimalMC) Then
            mIsDataPointTypeTermiteDecimalMC = True
        Else
            ' Any other T fails here at construction, so later methods can assume one flag is set.
            Throw New InvalidOperationException(String.Format("Type '{0}' is not supported by '{1}'. [CGL-0049]", GetType(T).FullName, Me.GetType.FullName))
        End If

        ' Checked only in Debug builds. Release builds skip this assertion.
        System.Diagnostics.Debug.Assert(GetType(T).IsValueType, "[CGL-0050]")
    End Sub

    ''' <summary>
    ''' Returns true to indicate this DPA is numeric (can be cast to DPANumeric)
    ''' </summary>
    Overrides ReadOnly Property IsDPANumeric() As Boolean
        Get
            ' Callers check this before casting an IDPA to DPANumeric.
            Return True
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
    Public Function Clone(ByVal newKey As String) As DPANumeric(Of T)
        Dim newDPA As New DPANumeric(Of T)(mDescription, mBeginDate, mCount, mInterval, newKey)
        If mDataPoints IsNot Nothing Then
            If TypeOf (mDataPoints(0)) Is ICloneable Then
                For i As Integer = 0 To mCount - 1
                    newDPA.mDataPoints(i) = CType(DirectCast(mDataPoints(i), ICloneable).Clone, T) 'Note: Cloning happens here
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
    Public Sub CopyFrom(ByVal sourceDPA As DPANumeric(Of T))

        ' The source must lie wholly inside this series. Otherwise nothing is copied.
        If sourceDPA.BeginDate >= Me.BeginDate AndAlso sourceDPA.EndDate <= Me.EndDate Then
            '-- OK to copy from this source DPA

        Else
            Throw New ArgumentException("Can't copy data from source DPA that is outside the date/time range of the destination DPA. [BOD-0061]")
        End If

        If Me.Interval = sourceDPA.Interval Then
            Dim newstart As Integer = Me.IndexForTimestamp(sourceDPA.BeginDate)
            Array.Copy(sourceDPA.mDataPoints, 0, Me.mDataPoints, newstart, sourceDPA.Count)
        Else
            Dim destIndex As Integer
            For i As Integer = 0 To sourceDPA.Count - 1
                ' If several source timestamps map to the same destination index, the later one
                ' overwrites the earlier.
                destIndex = Me.IndexForTimestamp(sourceDPA.TimestampForIndex(i))
                Me.mDataPoints(destIndex) = sourceDPA.mDataPoints(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Are all values in the DPA array nonexistent (zero) or zero value?  Returns false as soon as the first non-zero value is encountered.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AreAllValuesNullOrZero() As Boolean
        If mIsDataPointTypeDouble Then
            ' The cast returns the same stored array typed as Double(), so elements are read
            ' directly instead of through T.
            Dim dpa2 As Double() = CType(mDataPoints, Double())
            For i As Integer = 0 To mCount - 1
                ' NaN is not equal to 0, so a NaN value counts as non-zero.
                If dpa2(i) <> 0 Then
                    Return False
                End If
            Next
        ElseIf mIsDataPointTypeInteger Then
            Dim dpa2 As Integer() = CType(mDataPoints, Integer())
            For i As Integer = 0 To mCount - 1
                If dpa2(i) <> 0 Then
                    Return False
                End If
            Next
        ElseIf mIsDataPointTypeTermiteDecimal Then
            Dim dpa2 As TermiteDecimal() = CType(mDataPoints, TermiteDecimal())
            For i As Integer = 0 To mCount - 1
                ' ValueOrZero is compared, so a nonexistent value counts the same as zero.
                If dpa2(i).ValueOrZero <> 0 Then
                    Return False
                End If
            Next
        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            Dim dpa2 As TermiteDecimalMC() = CType(mDataPoints, TermiteDecimalMC())
            For i As Integer = 0 To mCount - 1
                If dpa2(i).ValueOrZero <> 0 Then
                    Return False
                End If
            Next
        End If
        ' Also reached when the count is zero, so an empty series reports all values as zero.
        Return True
    End Function

    ''' <summary>
    ''' This is the inverse of AreAllValuesNullOrZero, so it returns False for an empty series.
    ''' </summary>
    Public Function IsAnyValueNonZero() As Boolean
        Return Not AreAllValuesNullOrZero()
    End Function

    ''' <summary>
    ''' Retrieves a datapoint value from this DPA object.  Returns a TermiteDecimal value regardless of the datapoint type.
    ''' </summary>
    ''' <param name="tstamp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetValue_Decimal(ByVal tstamp As Date) As TermiteDecimal
        ' The timestamp is turned into an index first, and the index overload does the type
        ' conversion.
        Return GetValue_Decimal(IndexForTimestamp(tstamp))
    End Function

    ''' <summary>
    ''' Retrieves a datapoint value from this DPA object.  Returns a TermiteDecimal value regardless of the datapoint type.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetValue_Decimal(ByVal index As Integer) As TermiteDecimal
        If mIsDataPointTypeDouble Then
            Return CDbl(mDataPoints(index))

        ElseIf mIsDataPointTypeInteger Then
            Return CInt(mDataPoints(index))

        ElseIf mIsDataPointTypeTermiteDecimal Then
            Return CType(mDataPoints(index), TermiteDecimal)

        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            Return CType(mDataPoints(index), TermiteDecimalMC)

        End If
    End Function

    Public Function GetVMC_DecimalMC(ByVal tstamp As Date) As TermiteDecimalMC
        Return GetVMC_DecimalMC(IndexForTimestamp(tstamp))
    End Function

    Public Function GetVMC_DecimalMC(ByVal index As Integer) As TermiteDecimalMC
        If mIsDataPointTypeDouble Then
            Return CDbl(mDataPoints(index))

        ElseIf mIsDataPointTypeInteger Then
            Return CInt(mDataPoints(index))

        ElseIf mIsDataPointTypeTermiteDecimal Then
            Return CType(mDataPoints(index), TermiteDecimal)

        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            Return CType(mDataPoints(index), TermiteDecimalMC)

        End If
    End Function

    ''' <summary>
    ''' Rounds all non-zero values using default number specified by RoundingDigits property. Is available to a user of the DPA class.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RoundAllValues()

        ' With RoundingDigits left as Nothing, this call changes nothing.
        If Me.mRoundingDigits IsNot Nothing Then
            RoundAllValues(Me.mRoundingDigits.Value)
        End If
    End Sub

    ''' <summary>
    ''' Rounds all non-zero values in this DPA object to the specified number of digits.  Is available to a user of the DPA class.
    ''' </summary>
    ''' <param name="digits"></param>
    ''' <remarks></remarks>
    Public Sub RoundAllValues(ByVal digits As Integer)
        ' Integer series have no branch here and are left unchanged, since they hold no fractional
        ' digits.
        If mIsDataPointTypeDouble Then
            Dim dpa2 As Double() = CType(mDataPoints, Double())
            For i As Integer = 0 To mCount - 1
                ' AwayFromZero rounds a midpoint away from zero. For example, 0.125 to 2 digits
                ' gives 0.13 and -0.125 gives -0.13, not the 0.12 of banker's rounding.
                dpa2(i) = Math.Round(dpa2(i), digits, MidpointRounding.AwayFromZero)
            Next

        ElseIf mIsDataPointTypeTermiteDecimal Then
            ' The cast shares the stored array, and assigning .Value on an array element changes
            ' that element in place, so the rounding is kept.
            Dim dpa2 As TermiteDecimal() = CType(mDataPoints, TermiteDecimal())
            For i As Integer = 0 To mCount - 1
                ' Null or zero values are skipped and keep their current state.
                If Not dpa2(i).IsNullOrZero Then
                    dpa2(i).Value = Math.Round(dpa2(i).Value, digits, MidpointRounding.AwayFromZero)
                End If
            Next

        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            Dim dpa2 As TermiteDecimalMC() = CType(mDataPoints, TermiteDecimalMC())
            For i As Integer = 0 To mCount - 1
                If Not dpa2(i).IsNullOrZero Then
                    dpa2(i).Value = Math.Round(dpa2(i).Value, digits, MidpointRounding.AwayFromZero)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Digits to round to when calling RoundAllValues() with no parameters
    ''' </summary>
    ''' <remarks>Can be Nothing</remarks>
    Public Property RoundingDigits() As Integer?
        Get
            Return Me.mRoundingDigits
        End Get
        Set(ByVal value As Integer?)
            Me.mRoundingDigits = value
        End Set
    End Property

    Public Sub SetRoundingDigits(ByVal formatString As String)
        ' An empty or missing format clears the rounding, so RoundAllValues() with no digits will
        ' then do nothing.
        If String.IsNullOrEmpty(formatString) Then
            Me.mRoundingDigits = Nothing
        ElseIf IsNumeric(formatString) Then
            ' Only the zeros right after the decimal point are counted. For example, "0.00" gives
            ' 2, "12" gives 0, and "1.50" gives 0 because the first digit after the point is 5.
            Me.mRoundingDigits = 0
            Dim i0 As Integer = formatString.IndexOf(CChar("."))
            If i0 >= 0 Then
                For i As Integer = i0 + 1 To formatString.Length - 1
                    If formatString.Chars(i) = CChar("0") Then
                        Me.mRoundingDigits = CType(Me.mRoundingDigits, Integer) + 1
                    Else
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the value of a datapoint for the designated time.  Numeric parameters in range TermiteDecimal.Min to TermiteDecimal.Max are accepted.
    ''' </summary>
    ''' <param name="tstamp"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub SetValue(ByVal tstamp As Date, ByVal value As TermiteDecimal)
        SetValueN(IndexForTimestamp(tstamp), value)
    End Sub

    ''' <summary>
    ''' Sets the value of a datapoint at the designated array index.  Numeric parameters in range TermiteDecimal.Min to TermiteDecimal.Max are accepted.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub SetValueN(ByVal index As Integer, ByVal value As TermiteDecimal) Implements IDPANumeric.SetValue
        ' The value is first converted to the actual stored type, then cast to T. The flags set in
        ' the constructor pick the branch.
        If mIsDataPointTypeDouble Then
            mDataPoints(index) = CType(CDbl(value), T)

        ElseIf mIsDataPointTypeInteger Then
            mDataPoints(index) = CType(CInt(value), T)

        ElseIf mIsDataPointTypeTermiteDecimal Then
            mDataPoints(index) = CType(value, T)

        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            ' The TermiteDecimal is converted to TermiteDecimalMC before the cast to T.
            mDataPoints(index) = CType(CType(value, TermiteDecimalMC), T)

        End If
    End Sub


    ''' <summary>
    ''' Sets the value of a datapoint for the designated time.  Numeric parameters in range TermiteDecimalMC.Min to TermiteDecimalMC.Max are accepted.
    ''' </summary>
    ''' <param name="tstamp"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub SetVMC(ByVal tstamp As Date, ByVal value As TermiteDecimalMC)
        SetVMC(IndexForTimestamp(tstamp), value)
    End Sub

    ''' <summary>
    ''' Sets the value of a datapoint at the designated array index.  Numeric parameters in range TermiteDecimalMC.Min to TermiteDecimalMC.Max are accepted.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub SetVMC(ByVal index As Integer, ByVal value As TermiteDecimalMC)
        If mIsDataPointTypeDouble Then
            mDataPoints(index) = CType(CDbl(value), T)

        ElseIf mIsDataPointTypeInteger Then
            mDataPoints(index) = CType(CInt(value), T)

        ElseIf mIsDataPointTypeTermiteDecimal Then
            ' The TermiteDecimalMC is converted to TermiteDecimal before the cast to T.
            mDataPoints(index) = CType(CType(value, TermiteDecimal), T)

        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            mDataPoints(index) = CType(value, T)

        End If
    End Sub

End Class

End Namespace
