Imports System

Namespace Lantarel.Common.General
    ''' <summary>
    ''' Base class for non-numeric data points on a contiguous to the right time grid.
    ''' Timestamp coordinate system.
    ''' Points to the right of timestamps (in time grid).
    ''' </summary>
    ''' <typeparam name="T">Type of data point.</typeparam>
    Public Class DPA(Of T)
        Inherits DPACyclicBase(Of T)
        Implements System.ICloneable

#Region "Construction"

        ''' <summary>
        ''' Default constructor (for hourly data for a quarter)>
        ''' </summary>
        ''' <param name="description">Any text description.</param>
        ''' <param name="firstDateInQuarter">Beginning date of DPA.</param>
        ''' <param name="key">Key value identifying the DPA.</param>
        ''' <remarks>Length and interval parameters are set for hourly data for the quarter in which firstDateInQuarter belongs.</remarks>
        Public Sub New(ByVal description As String, ByVal firstDateInQuarter As Date, Optional ByVal key As String = Nothing)
            ' Delegates to the generic constructor with one point per hour, where the count comes
            ' from CalendarRoutines.GetHoursInQuarter for the quarter holding firstDateInQuarter.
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
        Public Sub New(ByVal description As String, ByVal beginDate As Date, ByVal count As Integer, ByVal interval As TimeInterval, Optional ByVal key As String = Nothing)
            MyBase.New(description, beginDate, count, interval, key)
        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Returns false -- this is not a numeric DPA.
        ''' </summary>
        Public Overrides ReadOnly Property IsDPANumeric() As Boolean
            Get
                Return False
            End Get
        End Property
#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Returns the clone typed as IDPA, for callers that only hold an IDPA reference.
        ''' </summary>
        Public Overrides Function CloneO(ByVal newKey As String) As IDPA
            Return Me.Clone(newKey)
        End Function

        ''' <summary>
        ''' Clones a DPA.
        ''' </summary>
        ''' <returns> A new DPA of the same type, with the same key, description, begin date, count, interval and data values, in clones of the original data values.</returns>
        Public Overloads Function Clone() As Object Implements ICloneable.Clone
            ' This overload keeps the current key. Use Clone(newKey) to give the copy its own key.
            Return Me.Clone(mKey)
        End Function

        ''' <summary>
        ''' Clones a DPA.
        ''' </summary>
        ''' <returns> A new DPA of the same type, with the same description, begin date count, interval and data values, but with a new key, in clones of the original data values.</returns>
        Public Overloads Function Clone(ByVal newKey As String) As DPA(Of T)
            Dim NewDPA As New DPA(Of T)(mDescription, mBeginDate, mCount, mInterval, newKey)
            If mDataPoints IsNot Nothing Then
                ' Deep or shallow copy is chosen from element 0, unless element 0 is Nothing, in
                ' which case each element's own cloneability decides.
                If TypeOf mDataPoints(0) Is System.ICloneable OrElse mDataPoints(0) Is Nothing Then
                    For I As Integer = 0 To mCount - 1
                        ' Cloneable elements are cloned; other elements, including Nothing, are copied as is.
                        If TypeOf mDataPoints(I) Is System.ICloneable Then
                            NewDPA.mDataPoints(I) = CType(CType(mDataPoints(I), System.ICloneable).Clone(), T)
                        Else
                            NewDPA.mDataPoints(I) = mDataPoints(I)
                        End If
                    Next I
                Else
                    ' For reference types that are not cloneable, both DPAs end up holding the
                    ' same instances.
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
        Public Sub CopyFrom(ByVal sourceDPA As DPA(Of T))
            ' The source range must lie inside this DPA's range. Otherwise nothing is copied and
            ' ArgumentException is thrown.
            If sourceDPA.BeginDate < BeginDate OrElse sourceDPA.EndDate > EndDate Then
                Throw New System.ArgumentException("Can't copy data from source DPA that is outside the date/time range of the destination DPA. [CGL-0060]")
            End If
            If Interval = sourceDPA.Interval Then
                'Same interval, use array copy.
                Dim StartIndex As Integer = IndexForTimestamp(sourceDPA.BeginDate)
                ' With equal intervals the source points fill a contiguous block. For example, an
                ' hourly destination starting at 00:00 and a 5-point source starting at 03:00 fill
                ' indices 3 to 7.
                System.Array.Copy(sourceDPA.mDataPoints, 0, mDataPoints, StartIndex, sourceDPA.Count)
            Else
                'Different interval, copy one point at a time.
                For I As Integer = 0 To sourceDPA.Count - 1
                    ' Each source timestamp is mapped to its own destination slot. When several
                    ' source points land in the same slot, the last one wins.
                    Dim Index As Integer = IndexForTimestamp(sourceDPA.TimestampForIndex(I))
                    mDataPoints(Index) = sourceDPA.mDataPoints(I)
                Next I
            End If
        End Sub

#End Region

    End Class
End Namespace
