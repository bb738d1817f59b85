Namespace Lantarel.Common.General
''' <summary>
''' A cyclic DPA for numeric data points. T must be Double, Integer, TermiteDecimal or
''' TermiteDecimalMC, and the constructor throws for any other type.
''' </summary>
Public Class DPANumeric(Of T)
    Inherits DPACyclicBase(Of T)
    Implements ICloneable, IDPANumeric

#Region "Constructors"

    ''' <overloads>
    '''   Initializes a new instance of the <see cref="DPANumeric(Of T)" /> class.
    ''' </overloads>
    ''' <summary>
    '''   Initializes a new instance of the <see cref="DPANumeric(Of T)" /> class
    '''   with a beginning date of the first hour of the specified month of the quarter 
    '''   and a count of the number of days (hours) in that quarter.
    ''' </summary>
    ''' <param name="description">
    '''   Description of the DPA
    ''' </param>
    ''' <param name="firstDateInQuarter">
    '''   First day of the quarter.
    ''' </param>
    ''' <param name="key">
    '''   Unique identifier for this DPA; may be 
    '''   <see langword="null" /> or empty.
    ''' </param>
    '''
    ''' <remarks>
    '''   The interval is assumed to be in hours.
    '''   You may be able to speed up initialization of a new DPA by increasing
    '''   a DPA's initial capacity via <see cref="AccommodateMoreDataPoints"/>.
    ''' </remarks>
    Public Sub New(ByVal description As String, ByVal firstDateInQuarter As DateTime, _
                   ByVal key As String)
        Me.New(description, _
               firstDateInQuarter, _
               CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), _
               New TimeInterval(1, DateInterval.Hour), _
               key)
    End Sub

    ''' <summary>
    '''   Initializes a new instance of the <see cref="DPANumeric(Of T)" /> class
    '''   with a beginning date and a count of the number of date/times.
    ''' </summary>
    ''' <param name="description">
    '''   Description of the DPA
    ''' </param>
    ''' <param name="beginDate">
    '''   Beginning <see cref="DateTime" />.
    ''' </param>
    ''' <param name="key">
    '''   Unique identifier for this DPA; may be 
    '''   <see langword="null" /> or empty.
    ''' </param>
    ''' <remarks>
    '''   You may be able to speed up initialization of a new DPA by increasing
    '''   a DPA's initial capacity via <see cref="AccommodateMoreDataPoints"/>.
    ''' </remarks>
    Public Sub New(ByVal description As String, ByVal beginDate As DateTime, _
                   ByVal count As Integer, ByVal interval As TimeInterval, _
                   ByVal key As String)
        MyBase.New(description, beginDate, count, interval, key)

        ' Exactly one of these flags ends up True. Every later method branches on them and does
        ' not test GetType(T) again.
        mIsDataPointTypeDouble = False
        mIsDataPointTypeInteger = False
        mIsDataPointTypeTermiteDecimal = False
        mIsDataPointTypeTermiteDecimalMC = False

        ' Various initialization steps required for supporting different data point types.
        If GetType(T) Is GetType(Double) Then
            mIsDataPointTypeDouble = True
        ElseIf GetType(T) Is GetType(Integer) Then
            mIsDataPointTypeInteger = True
        ElseIf GetType(T) Is GetType(TermiteDecimal) Then
            mIsDataPointTypeTermiteDecimal = True
        ElseIf GetType(T) Is GetType(TermiteDecimalMC) Then
            mIsDataPointTypeTermiteDecimalMC = True
        Else
            ' Unsupported types are rejected here, at construction, so later methods never see an
            ' unknown T.
            Throw New InvalidOperationException(String.Format("Type '{0}' is not " &
                                                              "supported by '{1}'. [CGL-0049]",
                                                              GetType(T).FullName, _
                                                              Me.GetType.FullName))
        End If
    End Sub

#End Region

#Region "Public Overrides"

    ''' <summary>
    '''   Indicates if a DPA stores numeric data.
    ''' </summary>
    Public Overrides ReadOnly Property IsDPANumeric() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Provides covariance for the Clone method.
    ''' </summary>
    ''' <param name="newKey">The key to use for the new clone of the DPA.</param>
    Public Overrides Function CloneO(ByVal newKey As String) As IDPA

        Return Clone(newKey)

    End Function

#End Region

#Region "Public Methods"

    Public Function Clone() As Object Implements ICloneable.Clone

        Return Clone(mKey)

    End Function

    Public Function Clone(ByVal newKey As String) As DPANumeric(Of T)

        Dim dpaOut As New DPANumeric(Of T)(mDescription, mBeginDate, _
                                            mCount, mInterval, newKey)

        If Not mDataPoints Is Nothing Then
            ' Only the first element's type is tested, and then every element is cloned. Unlike
            ' the non-numeric DPA, null entries are not skipped here.
            If TypeOf mDataPoints(0) Is ICloneable Then
                For i As Integer = 0 To mCount - 1
                    dpaOut.mDataPoints(i) = CType(CType(mDataPoints(i), _
                                                  ICloneable).Clone, T)
                Next
            Else
                ' For value types such as Double and Integer, this copies the values themselves.
                Array.Copy(mDataPoints, dpaOut.mDataPoints, mCount)
            End If
        End If

        Return dpaOut

    End Function

    ''' <summary>
    '''   Copy data from another DPA; the data from the source DPA replaces
    '''   data in the destination DPA (replacing data with Null and/or missing data-points
    '''   is allowed).
    ''' </summary>
    ''' <param name="sourceDPA">
    '''   The DPA from which data is to be copied.
    ''' </param>
    ''' <exception cref="ArgumentException">
    '''   The beginning and ending <see cref="DateTime" /> of the 
    '''   source DPA is outside the date/time range of the destination DPA.
    ''' </exception>
    Public Sub CopyFrom(ByVal sourceDPA As DPANumeric(Of T))
        Dim index As Integer

        ' The whole source range must lie inside this DPA. A source that only partly overlaps is
        ' rejected, not trimmed.
        If sourceDPA.BeginDate < BeginDate OrElse sourceDPA.EndDate > EndDate Then
            Throw New ArgumentException("Can't copy data from source DPA that is " &
                                        "outside the date/time range of the destination " &
                                        "DPA. [BOD-0061]")
        End If

        If Interval = sourceDPA.Interval Then
            ' With equal intervals, the source is copied as one contiguous block, starting at the
            ' index of its begin date.
            index = IndexForTimestamp(sourceDPA.BeginDate)
            Array.Copy(sourceDPA.mDataPoints, 0, mDataPoints, index, sourceDPA.Count)
        Else
            ' With different intervals, each point is placed by its own timestamp. If several
            ' source points map to the same index, the last one written is kept.
            For sourceIndex As Integer = 0 To sourceDPA.Count - 1
                index = IndexForTimestamp(sourceDPA.TimestampForIndex(sourceIndex))
                mDataPoints(index) = sourceDPA.mDataPoints(sourceIndex)
            Next
        End If

    End Sub

#End Region

#Region " Data Series Analysis Operations "

    ''' <summary>
    '''   Returns a value indicating if all values are null or zero.
    ''' </summary>
    ''' <returns>
    '''   <see langword="true" /> if the value is null or zero in all index
    '''   positions, <see langword="false" /> otherwise.
    ''' </returns>
    Public Function AreAllValuesNullOrZero() As Boolean

        ' An empty DPA (mCount = 0) returns True. For Double, NaN <> 0 is True, so a NaN point
        ' counts as non-zero.
        If mIsDataPointTypeDouble Then
            ' A T() array cannot be converted to Double() directly in generic code, so the cast
            ' goes through Object. The result is the same array, not a copy.
            Dim data As Double() = CType(CObj(mDataPoints), Double())
            For i As Integer = 0 To mCount - 1
                If data(i) <> 0 Then
                    Return False
                End If
            Next
        ElseIf mIsDataPointTypeInteger Then
            Dim data As Integer() = CType(CObj(mDataPoints), Integer())
            For i As Integer = 0 To mCount - 1
                If data(i) <> 0 Then
                    Return False
                End If
            Next
        ElseIf mIsDataPointTypeTermiteDecimal Then
            Dim data As TermiteDecimal() = CType(CObj(mDataPoints), TermiteDecimal())
            For i As Integer = 0 To mCount - 1
                ' ValueOrZero lets null entries count as zero.
                If data(i).ValueOrZero <> 0 Then
                    Return False
                End If
            Next
        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            Dim data As TermiteDecimalMC() = CType(CObj(mDataPoints), TermiteDecimalMC())
            For i As Integer = 0 To mCount - 1
                If data(i).ValueOrZero <> 0 Then
                    Return False
                End If
            Next
        End If

        Return True

    End Function

    ''' <summary>
    '''   Returns a value indicating if at least one value is non-zero.
    ''' </summary>
    ''' <returns>
    '''   <see langword="true" /> if a value is non-zero in at least one index
    '''   position, <see langword="false" /> if the value is null or zero
    '''   in all positions.
    ''' </returns>
    Public Function IsAnyValueNonZero() As Boolean

        ' Because this is the exact negation, null entries count as zero here too.
        Return Not AreAllValuesNullOrZero()

    End Function

#End Region

#Region "Value Methods"

    ''' <summary>
    '''   Gets the <see cref="TermiteDecimal" /> value at a timestamp.
    ''' </summary>
    ''' <param name="tstamp">
    '''   The timestamp of the desired data.
    ''' </param>
    ''' <remarks>
    '''   If the DPA's template type does not support <see cref="TermiteDecimal" />
    '''   as the data value then a value of zero is always returned.
    ''' </remarks>
    Public Function GetValue_Decimal(ByVal tstamp As DateTime) As TermiteDecimal

        Return GetValue_Decimal(IndexForTimestamp(tstamp))

    End Function

    ''' <summary>
    '''   Gets the <see cref="TermiteDecimal" /> value at an index.
    ''' </summary>
    ''' <param name="index">
    '''   Index of the desired data.
    ''' </param>
    ''' <remarks>
    '''   If the DPA's template type does not support <see cref="TermiteDecimal" />
    '''   as the data value then a value of zero is always returned.
    ''' </remarks>
    Public Function GetValue_Decimal(ByVal index As Integer) As TermiteDecimal

        ' Convert.ToDecimal(Double) throws OverflowException for NaN, infinity or values outside
        ' the Decimal range. Otherwise it rounds to 15 significant digits.
        If mIsDataPointTypeDouble Then
            Return Convert.ToDecimal(CType(CObj(Me.mDataPoints(index)), Double))
        ElseIf mIsDataPointTypeInteger Then
            ' Every Int32 value fits in Decimal exactly.
            Return Convert.ToDecimal(CType(CObj(Me.mDataPoints(index)), Integer))
        ElseIf mIsDataPointTypeTermiteDecimal Then
            Return CType(CType(CObj(Me.mDataPoints(index)), TermiteDecimal), _
                         TermiteDecimal)
        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            Return CType(CType(CObj(Me.mDataPoints(index)), TermiteDecimalMC), _
                         TermiteDecimal)
        Else
            ' This is reached only if no type flag is set. The constructor sets one for every T it
            ' accepts.
            Return Nothing
        End If

    End Function

    ''' <summary>
    '''   Gets the <see cref="TermiteDecimalMC" /> value at a timestamp.
    ''' </summary>
    ''' <param name="tstamp">
    '''   The timestamp of the desired data.
    ''' </param>
    ''' <remarks>
    '''   If the DPA's template type does not support <see cref="TermiteDecimalMC" />
    '''   as the data value then a value of zero is always returned.
    ''' </remarks>
    Public Function GetVMC_DecimalMC(ByVal tstamp As DateTime) As TermiteDecimalMC

        Return GetVMC_DecimalMC(IndexForTimestamp(tstamp))

    End Function

    ''' <summary>
    '''   Gets the <see cref="TermiteDecimalMC" /> value at an index.
    ''' </summary>
    ''' <param name="index">
    '''   Index of the desired data.
    ''' </param>
    ''' <remarks>
    '''   If the DPA's template type does not support <see cref="TermiteDecimalMC" />
    '''   as the data value then a value of zero is always returned.
    ''' </remarks>
    Public Function GetVMC_DecimalMC(ByVal index As Integer) As TermiteDecimalMC

        ' Convert.ToDecimal(Double) throws OverflowException for NaN, infinity or values outside
        ' the Decimal range.
        If mIsDataPointTypeDouble Then
            Return Convert.ToDecimal(CType(CObj(Me.mDataPoints(index)), Double))
        ElseIf mIsDataPointTypeInteger Then
            Return Convert.ToDecimal(CType(CObj(Me.mDataPoints(index)), Integer))
        ElseIf mIsDataPointTypeTermiteDecimal Then
            ' The value is converted from TermiteDecimal to TermiteDecimalMC.
            Return CType(CType(CObj(Me.mDataPoints(index)), TermiteDecimal), _
                         TermiteDecimalMC)
        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            Return CType(CObj(Me.mDataPoints(index)), TermiteDecimalMC)
        Else
            ' This is reached only if no type flag is set. The constructor sets one for every T it
            ' accepts.
            Return Nothing
        End If

    End Function

#End Region

#Region "Rounding"

    ''' <summary>
    '''   Rounds the entire DPA to the number of decimal digits given by
    '''   <see cref="RoundingDigits" />.
    ''' </summary>
    ''' <remarks>
    '''   This is not possible if the DPA stores the values as integers.
    ''' </remarks>
    Public Sub RoundAllValues()

        ' Nothing to do if rounding values has not been specified.
        If mRoundingDigits.HasValue Then
            ' If RoundingDigits is null, the values are left unchanged.
            RoundAllValues(mRoundingDigits.Value)
        End If

    End Sub

    ''' <summary>
    '''   Rounds the entire DPA to the specified number of decimal digits.
    ''' </summary>
    ''' <param name="digits">
    '''   Number of decimal digits.
    ''' </param>
    ''' <remarks>
    '''   This method is not possible if the DPA stores values as integers.
    ''' </remarks>
    Public Sub RoundAllValues(ByVal digits As Integer)

        ' There is no Integer branch, so integer data is left unchanged. AwayFromZero rounds a
        ' midpoint up in magnitude: 2.5 becomes 3 at 0 digits, where the default midpoint rule
        ' gives 2. For Double, Math.Round accepts only 0 to 15 digits and throws
        ' ArgumentOutOfRangeException outside that range.
        If mIsDataPointTypeDouble Then
            ' The cast refers to mDataPoints itself, so the writes below change the stored values
            ' in place.
            Dim data As Double() = CType(CObj(mDataPoints), Double())
            For i As Integer = 0 To mCount - 1
                data(i) = Math.Round(data(i), digits, MidpointRounding.AwayFromZero)
            Next
        ElseIf mIsDataPointTypeTermiteDecimal Then
            Dim data As TermiteDecimal() = CType(CObj(mDataPoints), TermiteDecimal())
            For i As Integer = 0 To mCount - 1
                ' Null and zero entries are skipped and kept exactly as they are. For Decimal,
                ' Math.Round accepts only 0 to 28 digits.
                If Not data(i).IsNullOrZero Then
                    data(i).Value = Math.Round(data(i).Value, _
                                               digits, MidpointRounding.AwayFromZero)
                End If
            Next
        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            Dim data As TermiteDecimalMC() = CType(CObj(mDataPoints), TermiteDecimalMC())
            For i As Integer = 0 To mCount - 1
                ' Null and zero entries are skipped and kept exactly as they are.
                If Not data(i).IsNullOrZero Then
                    data(i).Value = Math.Round(data(i).Value, _
                                              digits, MidpointRounding.AwayFromZero)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    '''   Number of significant decimal digits to which the data series is rounded
    '''   or <see langword="null" /> if the data is not rounded.
    ''' </summary>
    Public Property RoundingDigits() As Integer? _
        Implements IDPANumeric.RoundingDigits
        Get
            ' Null means no rounding is applied.
            Return mRoundingDigits
        End Get
        Set(ByVal digits As Integer?)
            mRoundingDigits = digits
        End Set
    End Property

    ''' <summary>
    '''    Sets the number of decimal digits of DPA data to round to from a number
    '''    format string.
    ''' </summary>
    ''' <param name="formatString">
    '''   A numeric with periods and zeros that represents the format of a number.
    '''   Periods represent the placement of a decimal, and zeros represent number
    '''   of number places. Ex. 1 = '0', 1.1 = '0.0', 1.01 = '0.00'.
    ''' </param>
    ''' <remarks>
    '''   This method is used to set the number of significant decimal digits that
    '''   DPA data will be rounded to.
    ''' </remarks>
    Public Sub SetRoundingDigits(ByVal formatString As String)
        ' Null or empty clears the rounding setting. A string that IsNumeric rejects leaves the
        ' current setting unchanged.
        If String.IsNullOrEmpty(formatString) Then
            ' No rounding digits
            mRoundingDigits = Nothing
        ElseIf IsNumeric(formatString) Then
            mRoundingDigits = 0

            ' Only "." is treated as the decimal point.
            Dim m As Integer = formatString.IndexOf("."c)

            If m >= 0 Then
                ' Counting stops at the first character after the point that is not '0'. Examples:
                ' "0.00" gives 2, "0" gives 0, and "1.01" gives 1.
                For i As Integer = m + 1 To formatString.Length - 1
                    If formatString(i) <> "0"c Then
                        Exit For
                    End If
                    mRoundingDigits += 1
                Next
            End If
        Else
            ' Unknown format, do not round
        End If
    End Sub

#End Region

#Region " Set Data Value Methods "

    ''' <summary>
    '''   Sets a value of type <see cref="TermiteDecimal" /> at the specified
    '''   timestamp.
    ''' </summary>
    ''' <param name="tstamp">
    '''   The timestamp for the data.
    ''' </param>
    ''' <param name="value">
    '''   The data to set.
    ''' </param>
    ''' <remarks>
    '''   This method does nothing if the data type cannot represent
    '''   <see cref="TermiteDecimal" /> values.
    ''' </remarks>
    Public Sub SetValue(ByVal tstamp As DateTime, ByVal value As TermiteDecimal)

        ' The timestamp is converted to an index here, and the type conversion happens in
        ' SetValueN.
        SetValueN(IndexForTimestamp(tstamp), value)

    End Sub

    ''' <summary>
    '''   Sets a value of type <see cref="TermiteDecimal" /> at the specified
    '''   index.
    ''' </summary>
    ''' <param name="index">
    '''   Index of the desired data.
    ''' </param>
    ''' <param name="value">
    '''   The data to set.
    ''' </param>
    ''' <remarks>
    '''   This method does nothing if the data type cannot represent
    '''   <see cref="TermiteDecimal" /> values.
    ''' </remarks>
    Public Sub SetValueN(ByVal index As Integer, ByVal value As TermiteDecimal)

        If mIsDataPointTypeDouble Then
            ' Boxing through CObj is needed because generic code cannot convert a Double to T
            ' directly. Unboxing succeeds because the flag guarantees that T is Double. Decimal to
            ' Double can lose precision.
            Me.mDataPoints(index) = CType(CObj(Convert.ToDouble(CType(value, Decimal))), T)
        ElseIf mIsDataPointTypeInteger Then
            ' Convert.ToInt32(Decimal) rounds to the nearest integer and sends ties to the even
            ' number, so 2.5 becomes 2 and 3.5 becomes 4. Values outside the Int32 range throw
            ' OverflowException.
            Me.mDataPoints(index) = CType(CObj(Convert.ToInt32(CType(value, Decimal))), T)
        ElseIf mIsDataPointTypeTermiteDecimal Then
            Me.mDataPoints(index) = CType(CObj(value), T)
        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            Me.mDataPoints(index) = CType(CObj(CType(value, TermiteDecimalMC)), T)
        End If
    End Sub

    ''' <summary>
    '''   Set a data value represented by a <see cref="TermiteDecimal" /> in index
    '''   position <paramref name="index" />.
    ''' </summary>
    ''' <param name="index">
    '''   The index position in the DPA.
    ''' </param>
    ''' <param name="value">
    '''   The value to set.
    ''' </param>
    ''' <remarks>
    '''   This implements the <see cref="IDPANumeric.SetValue">
    '''   IDPANumeric.SetValue()</see> method
    '''   for derived (generic) classes by delegating to
    '''   <see cref="DPANumeric(Of T).SetValueN" />.
    ''' </remarks>
    Private Sub SetValue(ByVal index As Integer, _
                         ByVal value As TermiteDecimal) _
            Implements IDPANumeric.SetValue
        ' This is private because the interface member is reached only through IDPANumeric. Public
        ' callers use SetValueN or the timestamp overload.
        SetValueN(index, value)
    End Sub

    ''' <summary>
    '''   Sets a value of type <see cref="TermiteDecimalMC" /> at the specified
    '''   timestamp.
    ''' </summary>
    ''' <param name="tstamp">
    '''   The timestamp for the data.
    ''' </param>
    ''' <param name="value">
    '''   The data to set.
    ''' </param>
    ''' <remarks>
    '''   This method does nothing if the data type cannot represent
    '''   <see cref="TermiteDecimalMC" /> values.
    ''' </remarks>
    Public Sub SetVMC(ByVal tstamp As DateTime, ByVal value As TermiteDecimalMC)

        ' The timestamp is converted to an index here, and the index overload does the type
        ' conversion.
        SetVMC(IndexForTimestamp(tstamp), value)

    End Sub

    ''' <summary>
    '''   Sets a value of type <see cref="TermiteDecimalMC" /> at the specified
    '''   index.
    ''' </summary>
    ''' <param name="index">
    '''   Index of the desired data.
    ''' </param>
    ''' <param name="value">
    '''   The data to set.
    ''' </param>
    ''' <remarks>
    '''   This method does nothing if the data type cannot represent
    '''   <see cref="TermiteDecimalMC" /> values.
    ''' </remarks>
    Public Sub SetVMC(ByVal index As Integer, ByVal value As TermiteDecimalMC)

        If mIsDataPointTypeDouble Then
            ' Boxing through CObj lets the Double be stored as T. Decimal to Double can lose
            ' precision.
            Me.mDataPoints(index) = CType(CObj(Convert.ToDouble(CType(value, Decimal))), T)
        ElseIf mIsDataPointTypeInteger Then
            ' Convert.ToInt32(Decimal) sends ties to the even number, so 2.5 becomes 2. Values
            ' outside the Int32 range throw OverflowException.
            Me.mDataPoints(index) = CType(CObj(Convert.ToInt32(CType(value, Decimal))), T)
        ElseIf mIsDataPointTypeTermiteDecimal Then
            Me.mDataPoints(index) = CType(CObj(CType(value, TermiteDecimal)), T)
        ElseIf mIsDataPointTypeTermiteDecimalMC Then
            Me.mDataPoints(index) = CType(CObj(value), T)
        End If

    End Sub

#End Region

End Class
End Namespace
