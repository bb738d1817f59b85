Imports System

Namespace Lantarel.Common.General
    ''' <summary>
    ''' Base class for numeric data points on a contiguous to the right time grid.
    ''' Timestamp coordinate system.
    ''' Points to the right of timestamps (in time grid).
    ''' </summary>
    ''' <typeparam name="T">Type of data point.</typeparam>
    Partial Public Class DPANumeric(Of T)
        Inherits DPACyclicBase(Of T)
        Implements System.ICloneable, IDPANumeric

#Region "Construction and Destruction"

        ''' <summary>
        ''' Default constructor (for hourly data for a quarter)>
        ''' </summary>
        ''' <param name="description">Any text description.</param>
        ''' <param name="firstDateInQuarter">Beginning date of DPA.</param>
        ''' <param name="key">Key value identifying the DPA.</param>
        ''' <remarks>Length and interval parameters are set for hourly data for the quarter in which firstDateInQuarter belongs.</remarks>
        Public Sub New(ByVal description As String, ByVal firstDateInQuarter As Date, ByVal key As String)
            ' Same hourly-for-a-quarter default as DPA. The count comes from
            ' CalendarRoutines.GetHoursInQuarter.
            Me.New(description, firstDateInQuarter, _
             CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), _
             New TimeInterval(1, DateInterval.Hour), _
              key)
        End Sub

        ''' <summary>
        ''' Generic constructor.
        ''' </summary>
        ''' <param name="description">Any text description.</param>
        ''' <param name="beginDate">Beginning date of DPA.</param>
        ''' <param name="count">Number of timestamp/datapoint pairs.</param>
        ''' <param name="interval">Interval between timestamps. Can be any positive time interval, including subsecond intervals. </param>
        ''' <param name="key">Key value identifying the DPA.</param>
        Public Sub New(ByVal description As String, ByVal beginDate As Date, ByVal count As Integer, ByVal interval As TimeInterval, ByVal key As String)
            MyBase.New(description, beginDate, count, interval, key)
            ' The type of T is resolved once, here, into one of four flags. Every later method
            ' branches on these flags instead of testing types again. Any other T throws, so a
            ' constructed instance always has exactly one flag set.
            If GetType(T) Is GetType(System.Double) Then
                mIsDataPointTypeDouble = True
            ElseIf GetType(T) Is GetType(System.Int32) Then
                mIsDataPointTypeInteger = True
            ElseIf GetType(T) Is GetType(TermiteDecimal) Then
                mIsDataPointTypeTermiteDecimal = True
            ElseIf GetType(T) Is GetType(TermiteDecimalMC) Then
                mIsDataPointTypeTermiteDecimalMC = True
            Else
                ' The base constructor has already run when this throws, but no instance is
                ' returned to the caller.
                Throw New System.InvalidOperationException(String.Format("Type '{0}' is not supported by '{1}'. [CGL-0049]", GetType(T).FullName, Me.GetType().FullName))
            End If
        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Returns true.
        ''' </summary>
        Public Overrides ReadOnly Property IsDPANumeric() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region "Public Methods"

        Public Overrides Function CloneO(ByVal newKey As String) As IDPA
            ' Returns the clone typed as IDPA, for callers that only hold an IDPA reference.
            Return Me.Clone(newKey)
        End Function

        ''' <summary>
        ''' Clones a DPA.
        ''' </summary>
        ''' <returns> A new DPA of the same type, with the same key, description, begin date, count, interval and data values, in clones of the original data values.</returns>
        Public Overloads Function Clone() As Object Implements ICloneable.Clone
            ' This overload keeps the current key.
            Return Me.Clone(mKey)
        End Function

        ''' <summary>
        ''' Clones a DPA.
        ''' </summary>
        ''' <returns> A new DPA of the same type, with the same description, begin date count, interval and data values, but with a new key, in clones of the original data values.</returns>
        Public Overloads Function Clone(ByVal newKey As String) As DPANumeric(Of T)
            Dim NewDPA As New DPANumeric(Of T)(mDescription, mBeginDate, mCount, mInterval, newKey)
            If mDataPoints IsNot Nothing Then
                ' Double and Int32 are not ICloneable, so they always take the Array.Copy path.
                ' Only element 0 decides the branch.
                If TypeOf mDataPoints(0) Is System.ICloneable Then
                    For I As Integer = 0 To mCount - 1
                        ' Every element up to mCount is cloned through ICloneable.
                        NewDPA.mDataPoints(I) = CType(CType(mDataPoints(I), System.ICloneable).Clone(), T)
                    Next I
                Else
                    System.Array.Copy(mDataPoints, NewDPA.mDataPoints, mCount)
                End If
            End If
            Return NewDPA
        End Function

        ''' <summary>
        ''' Copies data point values from another DPA to this DPA.
        ''' </summary>
        ''' <param name="sourceDPA">The source DPA. to copy from.</param>
        ''' <remarks>The histories of monitor codes and metadata are not copied.</remarks>
        Public Sub CopyFrom(ByVal sourceDPA As DPANumeric(Of T))
            ' The source range must lie inside this DPA's range. Otherwise nothing is copied and
            ' ArgumentException is thrown.
            If sourceDPA.BeginDate < BeginDate OrElse sourceDPA.EndDate > EndDate Then
                Throw New System.ArgumentException("Can't copy data from source DPA that is outside the date/time range of the destination DPA. [BOD-0061]")
            End If
            If Interval = sourceDPA.Interval Then
                'Same interval, use array copy.
                Dim StartIndex As Integer = IndexForTimestamp(sourceDPA.BeginDate)
                ' With equal intervals the source block lands contiguously, starting at the index
                ' of the source begin date.
                System.Array.Copy(sourceDPA.mDataPoints, 0, mDataPoints, StartIndex, sourceDPA.Count)
            Else
                'Different interval, copy one point at a time.
                For I As Integer = 0 To sourceDPA.Count - 1
                    ' Each source timestamp is mapped to a destination slot. When several source
                    ' points share a slot, the last one wins.
                    Dim Index As Integer = IndexForTimestamp(sourceDPA.TimestampForIndex(I))
                    mDataPoints(Index) = sourceDPA.mDataPoints(I)
                Next I
            End If
        End Sub

        ''' <summary>
        ''' Returns true if all values are zero or Nothing.
        ''' </summary>
        ''' <remarks>Useful for determining if a DPA has no data.</remarks>
        Function AreAllValuesNullOrZero() As Boolean Implements IDPANumeric.AreAllValuesNullOrZero
            ' The array is cast to its concrete element type so it can be compared with zero
            ' without generic arithmetic. The cast is valid only because the constructor
            ' guarantees the flag matches T.
            If mIsDataPointTypeDouble Then
                For Index As Integer = 0 To mCount - 1
                    If DirectCast(CObj(mDataPoints), Double())(Index) <> 0.0 Then
                        Return False
                    End If
                Next Index
            ElseIf mIsDataPointTypeInteger Then
                For Index As Integer = 0 To mCount - 1
                    If DirectCast(CObj(mDataPoints), Int32())(Index) <> 0 Then
                        Return False
                    End If
                Next Index
            ElseIf mIsDataPointTypeTermiteDecimal Then
                For Index As Integer = 0 To mCount - 1
                    ' ValueOrZero lets empty values and zeros both count as no data.
                    If DirectCast(CObj(mDataPoints), TermiteDecimal())(Index).ValueOrZero <> 0 Then
                        Return False
                    End If
                Next Index
            ElseIf mIsDataPointTypeTermiteDecimalMC Then
                For Index As Integer = 0 To mCount - 1
                    If DirectCast(CObj(mDataPoints), TermiteDecimalMC())(Index).ValueOrZero <> 0 Then
                        Return False
                    End If
                Next Index
            End If
            ' An empty DPA (mCount = 0) also returns True.
            Return True
        End Function

        ''' <summary>
        ''' Returns true if any value is not zero or nothing.
        ''' </summary>
        ''' <remarks>Useful for determining if a DPA has any data.</remarks>
        Function IsAnyValueNonZero() As Boolean Implements IDPANumeric.IsAnyValueNonZero
            ' This is always the exact negation of AreAllValuesNullOrZero.
            Return Not AreAllValuesNullOrZero()
        End Function

        ''' <summary>
        ''' Returns the value at the specified timestamp, as a TermiteDecimal (mVal).
        ''' </summary>
        Public Function GetValue_Decimal(ByVal tstamp As Date) As TermiteDecimal Implements IDPANumeric.GetValue_Decimal
            Return GetValue_Decimal(IndexForTimestamp(tstamp))
        End Function

        ''' <summary>
        ''' Returns the value at the specified index, as a TermiteDecimal (mVal).
        ''' </summary>
        Public Function GetValue_Decimal(ByVal index As Integer) As TermiteDecimal Implements IDPANumeric.GetValue_Decimal
            If mIsDataPointTypeDouble Then
                ' CDec throws OverflowException for doubles outside the Decimal range, and for NaN
                ' or infinity.
                Return CType(CDec(DirectCast(CObj(mDataPoints(index)), Double)), TermiteDecimal)
            ElseIf mIsDataPointTypeInteger Then
                Return CType(CDec(DirectCast(CObj(mDataPoints(index)), Int32)), TermiteDecimal)
            ElseIf mIsDataPointTypeTermiteDecimal Then
                Return DirectCast(CObj(mDataPoints(index)), TermiteDecimal)
            ElseIf mIsDataPointTypeTermiteDecimalMC Then
                ' The result is a TermiteDecimal, so the monitor code is not part of the returned
                ' type.
                Return CType(DirectCast(CObj(mDataPoints(index)), TermiteDecimalMC), TermiteDecimal)
            End If
        End Function

        ''' <summary>
        ''' Gets the value and monitor code at the specified timestamp.
        ''' </summary>
        Public Function GetVMC_DecimalMC(ByVal tstamp As Date) As TermiteDecimalMC Implements IDPANumeric.GetVMC_DecimalMC
            Return GetVMC_DecimalMC(IndexForTimestamp(tstamp))
        End Function

        ''' <summary>
        ''' Gets the value and monitor code at the specified index.
        ''' </summary>
        Public Function GetVMC_DecimalMC(ByVal index As Integer) As TermiteDecimalMC Implements IDPANumeric.GetVMC_DecimalMC
            If mIsDataPointTypeDouble Then
                Return CType(CDec(DirectCast(CObj(mDataPoints(index)), Double)), TermiteDecimalMC)
            ElseIf mIsDataPointTypeInteger Then
                Return CType(CDec(DirectCast(CObj(mDataPoints(index)), Int32)), TermiteDecimalMC)
            ElseIf mIsDataPointTypeTermiteDecimal Then
                Return CType(DirectCast(CObj(mDataPoints(index)), TermiteDecimal), TermiteDecimalMC)
            ElseIf mIsDataPointTypeTermiteDecimalMC Then
                Return DirectCast(CObj(mDataPoints(index)), TermiteDecimalMC)
            End If
        End Function

        ''' <summary>
        ''' Rounds all values in the DPA, using the RoundingDigits property.
        ''' </summary>
        Public Sub RoundAllValues() Implements IDPANumeric.RoundAllValues
            ' When RoundingDigits is Nothing, the values are left unchanged.
            If mRoundingDigits.HasValue Then RoundAllValues(mRoundingDigits.Value)
        End Sub

        ''' <summary>
        ''' Rounds all values in the DPA to the specified number of digits after the decimal point.
        ''' </summary>
        Public Sub RoundAllValues(ByVal digits As Integer) Implements IDPANumeric.RoundAllValues
            ' There is no Int32 branch. Integer values have no fraction digits to round.
            If mIsDataPointTypeDouble Then
                Dim D() As Double = DirectCast(CObj(mDataPoints), Double())
                For Index As Integer = 0 To mCount - 1
                    ' AwayFromZero rounds 2.5 to 3 and -2.5 to -3 with 0 digits, where the default
                    ' midpoint rule would give 2.
                    D(Index) = Math.Round(D(Index), digits, MidpointRounding.AwayFromZero)
                Next Index
            ElseIf mIsDataPointTypeTermiteDecimal Then
                ' D refers to the same array as mDataPoints, and array elements are variables.
                ' Setting D(Index).Value therefore updates the stored element even if
                ' TermiteDecimal is a structure.
                Dim D() As TermiteDecimal = DirectCast(CObj(mDataPoints), TermiteDecimal())
                For Index As Integer = 0 To mCount - 1
                    ' Null and zero values are skipped. Zero is unchanged by rounding and null has
                    ' no value to round.
                    If Not D(Index).IsNullOrZero Then
                        D(Index).Value = Math.Round(D(Index).Value, digits, MidpointRounding.AwayFromZero)
                    End If
                Next Index
            ElseIf mIsDataPointTypeTermiteDecimalMC Then
                Dim D() As TermiteDecimalMC = DirectCast(CObj(mDataPoints), TermiteDecimalMC())
                For Index As Integer = 0 To mCount - 1
                    If Not D(Index).IsNullOrZero Then
                        D(Index).Value = Math.Round(D(Index).Value, digits, MidpointRounding.AwayFromZero)
                    End If
                Next Index
            End If
        End Sub

        ''' <summary>
        ''' Gets or sets the number of digits to be used to round values in this DPA.
        ''' </summary>
        Public Property RoundingDigits() As Nullable(Of Integer) Implements IDPANumeric.RoundingDigits
            Get
                Return mRoundingDigits
            End Get
            Set(ByVal value As Nullable(Of Integer))
                mRoundingDigits = value
            End Set
        End Property

        ''' <summary>
        ''' Sets the rounding digits using the numeric format string.
        ''' </summary>
        Public Sub SetRoundingDigits(ByVal formatString As String) Implements IDPANumeric.SetRoundingDigits

            ' An empty format clears RoundingDigits, so RoundAllValues() then does nothing.
            If String.IsNullOrEmpty(formatString) Then
                mRoundingDigits = New Nullable(Of Integer)
            Else
                ' Only format strings that parse as numbers change RoundingDigits. For example
                ' "#,##0.00" is not numeric, so the previous setting stays.
                If Microsoft.VisualBasic.IsNumeric(formatString) Then
                    mRoundingDigits = New Nullable(Of Integer)(0)
                    Dim FirstPeriodIndex As Integer = formatString.IndexOf("."c)
                    If FirstPeriodIndex >= 0 Then
                        ' Counts the consecutive zeros right after the first period. "0.000" gives
                        ' 3, "0.0010" gives 2, and "0" or "0." gives 0.
                        For Index As Integer = FirstPeriodIndex + 1 To formatString.Length - 1
                            If formatString(Index) = "0"c Then
                                mRoundingDigits = New Nullable(Of Integer)(mRoundingDigits.Value + 1)
                            Else
                                Exit For
                            End If
                        Next Index
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets the value at the specified timestamp.
        ''' </summary>
        Public Overloads Sub SetValue(ByVal tstamp As Date, ByVal value As TermiteDecimal) Implements IDPANumeric.SetValue
            SetValueN(IndexForTimestamp(tstamp), value)
        End Sub

        ''' <summary>
        ''' Sets the value at the specified timestamp.
        ''' </summary>
        Public Sub SetValueN(ByVal tstamp As Date, ByVal value As TermiteDecimal)
            SetValueN(IndexForTimestamp(tstamp), value)
        End Sub

        ''' <summary>
        ''' Sets the value at the specified index.
        ''' </summary>
        Public Sub SetValueN(ByVal index As Integer, ByVal value As TermiteDecimal)
            If mIsDataPointTypeDouble Then
                ' The TermiteDecimal passes through Decimal before becoming Double. How an empty
                ' TermiteDecimal converts is decided by its conversion operator.
                mDataPoints(index) = DirectCast(CObj(CDbl(CType(value, Decimal))), T)
            ElseIf mIsDataPointTypeInteger Then
                ' CInt rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4. Values outside the
                ' Int32 range throw OverflowException.
                mDataPoints(index) = DirectCast(CObj(CInt(CType(value, Decimal))), T)
            ElseIf mIsDataPointTypeTermiteDecimal Then
                mDataPoints(index) = DirectCast(CObj(value), T)
            ElseIf mIsDataPointTypeTermiteDecimalMC Then
                mDataPoints(index) = DirectCast(CObj(CType(value, TermiteDecimalMC)), T)
            End If
        End Sub

        ''' <summary>
        ''' Interface method for SetValue.
        ''' </summary>
        Private Sub ISetValue(ByVal index As Integer, ByVal value As TermiteDecimal) Implements IDPANumeric.SetValue
            ' This is private, so the index setter is reached as SetValueN on the class and as
            ' SetValue only through IDPANumeric.
            SetValueN(index, value)
        End Sub

        ''' <summary>
        ''' Sets the value and monitor code at the specified timestamp.
        ''' </summary>
        Public Sub SetVMC(ByVal tstamp As Date, ByVal value As TermiteDecimalMC) Implements IDPANumeric.SetVMC
            SetVMC(IndexForTimestamp(tstamp), value)
        End Sub

        ''' <summary>
        ''' Sets the value and monitor code at the specified index.
        ''' </summary>
        Public Sub SetVMC(ByVal index As Integer, ByVal value As TermiteDecimalMC) Implements IDPANumeric.SetVMC
            If mIsDataPointTypeDouble Then
                ' Storing into a Double or Int32 DPA keeps only the number. These element types
                ' have nowhere to keep the monitor code.
                mDataPoints(index) = DirectCast(CObj(CDbl(CType(value, Decimal))), T)
            ElseIf mIsDataPointTypeInteger Then
                mDataPoints(index) = DirectCast(CObj(CInt(CType(value, Decimal))), T)
            ElseIf mIsDataPointTypeTermiteDecimal Then
                mDataPoints(index) = DirectCast(CObj(CType(value, TermiteDecimal)), T)
            ElseIf mIsDataPointTypeTermiteDecimalMC Then
                mDataPoints(index) = DirectCast(CObj(value), T)
            End If
        End Sub

#End Region

#Region "Private Variables"

        ''' <summary>
        ''' Set by the constructor only. Exactly one of these flags is True on any constructed
        ''' instance.
        ''' </summary>
        Private mIsDataPointTypeDouble As Boolean = False
        Private mIsDataPointTypeInteger As Boolean = False
        Private mIsDataPointTypeTermiteDecimal As Boolean = False
        Private mIsDataPointTypeTermiteDecimalMC As Boolean = False

#End Region

    End Class
End Namespace
