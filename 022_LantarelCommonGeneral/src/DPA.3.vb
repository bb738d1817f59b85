Namespace Lantarel.Common.General
''' <summary>
'''   A cyclic DPA that stores data points of type T; used for non-numeric data points.
''' </summary>
Public Class DPA(Of T)
    Inherits DPACyclicBase(Of T)
    Implements ICloneable

#Region "Constructors"

    ''' <overloads>
    '''   Initializes a new instance of the <see cref="DPA(Of T)"/> class.
    ''' </overloads>
    ''' <summary>
    '''   Initializes a new instance of the <see cref="DPA(Of T)"/> class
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
        ' The count comes from CalendarRoutines.GetHoursInQuarter and is paired with a fixed
        ' one-hour interval, so there is one point per hour of the quarter.
        Me.New(description, _
               firstDateInQuarter, _
               CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), _
               New TimeInterval(1, DateInterval.Hour), _
               key)
    End Sub

    ''' <summary>
    '''   Initializes a new instance of the <see cref="DPA(Of T)"/> class
    '''   with a beginning date and a count of the number of date/times.
    ''' </summary>
    ''' <param name="description">
    '''   Description of the DPA
    ''' </param>
    ''' <param name="beginDate">
    '''   Beginning <see cref="DateTime"/>.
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
    End Sub

#End Region

#Region "Public Overrides"

    Public Overrides ReadOnly Property IsDPANumeric() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function CloneO(ByVal newKey As String) As IDPA

        Return Clone(newKey)

    End Function

#End Region

#Region "Public Methods"

    Public Function Clone() As Object Implements ICloneable.Clone

        Return Clone(mKey)

    End Function

    Public Function Clone(ByVal newKey As String) As DPA(Of T)

        Dim dpaOut As New DPA(Of T)(mDescription, mBeginDate, mCount, mInterval, newKey)

        If Not mDataPoints Is Nothing Then
            ' The type of the first element decides whether every element is cloned or the whole
            ' array is copied as it is; if the first element is Nothing, each element's own type decides.
            If TypeOf mDataPoints(0) Is ICloneable OrElse mDataPoints(0) Is Nothing Then
                For ii As Integer = 0 To mCount - 1
                    ' Cloneable entries are cloned; others, Nothing included, are copied as they are.
                    If TypeOf mDataPoints(ii) Is ICloneable Then
                        dpaOut.mDataPoints(ii) = CType(CType(mDataPoints(ii), ICloneable).Clone, T)
                    Else
                        dpaOut.mDataPoints(ii) = mDataPoints(ii)
                    End If
                Next
            Else
                ' For reference types this copies references, so both DPAs share the same element
                ' objects. Value types are copied as values.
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
    Public Sub CopyFrom(ByVal sourceDPA As DPA(Of T))
        Dim index As Integer

        ' The whole source range must lie inside this DPA. A source that only partly overlaps is
        ' rejected, not trimmed.
        If sourceDPA.BeginDate < BeginDate OrElse sourceDPA.EndDate > EndDate Then
            Throw New ArgumentException("Can't copy data from source DPA that is " &
                                        "outside the date/time range of the destination " &
                                        "DPA. [CGL-0060]")
        End If

        If Interval = sourceDPA.Interval Then
            ' With equal intervals, the source maps to one contiguous block. Example: if
            ' IndexForTimestamp gives 5 for the source begin date, 3 source points fill indexes 5
            ' to 7.
            index = IndexForTimestamp(sourceDPA.BeginDate)
            Array.Copy(sourceDPA.mDataPoints, 0, mDataPoints, index, sourceDPA.Count)
        Else
            ' With different intervals, each point is placed by its own timestamp. If several
            ' source points land on the same index, the last one written is kept.
            For sourceIndex As Integer = 0 To sourceDPA.Count - 1
                index = IndexForTimestamp(sourceDPA.TimestampForIndex(sourceIndex))
                mDataPoints(index) = sourceDPA.mDataPoints(sourceIndex)
            Next
        End If

    End Sub

#End Region

End Class
End Namespace
