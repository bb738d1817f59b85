Namespace Lantarel.Common.General
    ''' <summary>
    ''' The values are fixed explicitly, so reordering the members does not change the numbers that
    ''' are stored or compared.
    ''' </summary>
    Public Enum DataContinuity
        Cyclic = 0
        NoncyclicContiguous = 1
        NoncyclicNoncontiguous = 2
    End Enum

    ''' <summary>
    ''' Implemented by all DPA objects.
    ''' </summary>
    Public Interface IDPA

        ''' <summary>
        ''' Gets the key.
        ''' </summary>
        ReadOnly Property Key() As String

        ''' <summary>
        ''' Gets the description.
        ''' </summary>
        ReadOnly Property Description() As String

        ''' <summary>
        ''' Gets the begin date and time.
        ''' </summary>
        ''' <remarks>"Begin date and time" has different meanings, depending on the inheriting interface.</remarks>
        ReadOnly Property BeginDate() As Date

        ''' <summary>
        ''' Gets the end date and time.
        ''' </summary>
        ''' <remarks>"End date and time" has different meanings, depending on the inheriting interface.</remarks>
        ReadOnly Property EndDate() As Date

        ''' <summary>
        ''' Gets the number of datapoints.
        ''' </summary>
        ReadOnly Property Count() As Integer

        ''' <summary>
        ''' Gets the time interval between data points.
        ''' </summary>
        ReadOnly Property Interval() As TimeInterval

        ''' <summary>
        ''' Gets the continuity type of the DPA (cyclic, contiguous, discontiguous).
        ''' </summary>
        ReadOnly Property DataPointContinuityType() As DataContinuity

        ''' <summary>
        ''' Gets the type of datapoint in a DPA (float, decimal, monitor code, etc.).
        ''' </summary>
        ReadOnly Property DataPointType() As Type

        ''' <summary>
        ''' Returns true for DPAs containing numeric data.
        ''' </summary>
        ReadOnly Property IsDPANumeric() As Boolean

        ''' <summary>
        ''' Returns true for DPAs whose data is an IMonitorCode. Returns false for all other DPAs.
        ''' </summary>
        ReadOnly Property IsDataPointTypeIMonitorCode() As Boolean

        ''' <summary>
        ''' Gets the list of values.
        ''' </summary>
        ''' <value>A generic list.</value>
        ''' <remarks>Useful for clients who need to allow a list of values to be edited.</remarks>
        ReadOnly Property Values() As System.Collections.IList

        ''' <summary>
        ''' Gets the list of timestamps. The list of timestamps is read only. A list of timestamps cannot be assigned, and will be returned by reference.
        ''' </summary>
        ''' <value>A generic list.</value>
        ''' <remarks>Useful for clients who need to view a list of timestamps.</remarks>
        ReadOnly Property Timestamps() As System.Collections.Generic.IList(Of Date)

        ''' <summary>
        ''' Returns an IList of TimestampValuePair, useful for Infragistics DataScrollableGrid
        ''' </summary>
        ReadOnly Property TimestampPairs() As System.Collections.Generic.IList(Of DataPointTimestamps)

        ''' <summary>
        ''' Returns the element index for a timestamp.
        ''' </summary>
        Function IndexForTimestamp(ByVal tstamp As Date) As Integer

        ''' <summary>
        ''' Returns the timestamp for an element index.
        ''' </summary>
        Function TimestampForIndex(ByVal index As Integer) As Date

        ''' <summary>
        ''' Gets the value of an element specified by index.
        ''' </summary>
        ''' <remarks>Useful for clients that work by index.</remarks>
        Function GetValue(ByVal index As Integer) As Object

        ''' <summary>
        ''' Gets the value of an element specified by timestamp.
        ''' </summary>
        ''' <remarks>Useful for clients that work with timestamps.</remarks>
        Function GetValue(ByVal tstamp As Date) As Object

        ''' <summary>
        ''' Sets the value of an element specified by index.
        ''' </summary>
        ''' <remarks>Useful for clients that work by index.</remarks>
        Sub SetValue(ByVal index As Integer, ByVal value As Object)

        ''' <summary>
        ''' Sets the value of an element specified by timestamp.
        ''' </summary>
        ''' <remarks>Useful for clients that work with timestamps.</remarks>
        Sub SetValue(ByVal tstamp As Date, ByVal value As Object)

        ''' <summary>
        ''' Sets the same value for all elements in the DPA.
        ''' </summary>
        ''' <param name="value">Value to be set.</param>
        ''' <param name="cloneValue">True to clone the value before setting it. </param>
        ''' <remarks>False is used only if each element needs to reference a different instance of value.</remarks>
        Sub SetAllValues(ByVal value As Object, ByVal cloneValue As Boolean)

        ''' <summary>
        ''' Sets the same value for a range of contiguous elements in the DPA.
        ''' </summary>
        ''' <param name="firstTStamp">First timestamp to set</param>
        ''' <param name="lastTStamp">Last timestamp to set.</param>
        ''' <param name="value">Value to be set.</param>
        ''' <param name="cloneValue">True to clone the value before setting it.</param>
        ''' <remarks>False is used only if each element needs to reference a different instance of value.
        ''' All elements set.</remarks>
        Sub SetValues(ByVal firstTStamp As Date, ByVal lastTStamp As Date, _
                      ByVal value As Object, ByVal cloneValue As Boolean)

        ''' <summary>
        ''' Sets all datapoints and monitor codes to nothing.
        ''' </summary>
        Sub ClearAllValues()

        ''' <summary>
        ''' Returns true if all values in the DPA are the same.
        ''' </summary>
        Function AreAllValuesTheSame() As Boolean

        ''' <summary>
        ''' Return true if all values in the DPA are Nothing.
        ''' </summary>
        Function AreAllValuesNothing() As Boolean

#Region "Monitor codes"

        ''' <summary>
        ''' Returns the MC value at the element specified by index.
        ''' </summary>
        Function GetMC(ByVal index As Integer) As MCFunctions.MCEnum

        ''' <summary>
        ''' Returns the MC value at the element specified by timestamp.
        ''' </summary>
        Function GetMC(ByVal tstamp As Date) As MCFunctions.MCEnum

        ''' <summary>
        ''' Sets the MC at the element specified by index.
        ''' </summary>
        Sub SetMC(ByVal index As Integer, ByVal mc As MCFunctions.MCEnum)

        ''' <summary>
        ''' Sets the MC at the element specified by timestamp.
        ''' </summary>
        Sub SetMC(ByVal tstamp As Date, ByVal mc As MCFunctions.MCEnum)

        ''' <summary>
        ''' Sets all MCs to the specified value.
        ''' </summary>
        ''' <remarks>Only "All MC" is sensible for this method.</remarks>
        Sub SetAllMCs(ByVal mc As MCFunctions.MCEnum)

#End Region

        ''' <summary>
        ''' Returns a new DPA with the same contents, with a new key.
        ''' </summary>
        Function Clone(ByVal newKey As String) As IDPA

    End Interface

    ''' <summary>
    ''' Implemented by all numeric DPA types.
    ''' </summary>
    ''' <remarks>DPANumeric, DPARealTime, and DPAMultipleSource.</remarks>
    Public Interface IDPANumeric
        Inherits IDPA

        ''' <summary>
        ''' Returns the value at the element specified by index as TermiteDecimal.
        ''' </summary>
        Function GetValue_Decimal(ByVal index As Integer) As TermiteDecimal

        ''' <summary>
        ''' Returns the value at the element specified by timestamp as TermiteDecimal.
        ''' </summary>
        Function GetValue_Decimal(ByVal tstamp As Date) As TermiteDecimal

        ''' <summary>
        ''' Returns the value at the element specified by index as TermiteDecimalMC.
        ''' </summary>
        Function GetVMC_DecimalMC(ByVal index As Integer) As TermiteDecimalMC

        ''' <summary>
        ''' Returns the value at the element specified by timestamp as TermiteDecimalMC.
        ''' </summary>
        Function GetVMC_DecimalMC(ByVal tstamp As Date) As TermiteDecimalMC

        ''' <summary>
        ''' Sets the value at the element specified by index with a TermiteDecimal.
        ''' </summary>
        Sub SetValue(ByVal index As Integer, ByVal value As TermiteDecimal)

        ''' <summary>
        ''' Sets the value at the element specified by timestamp with a TermiteDecimal.
        ''' </summary>
        Sub SetValue(ByVal tstamp As Date, ByVal value As TermiteDecimal)

        ''' <summary>
        ''' Sets the value at the element specified by index with a TermiteDecimalMC.
        ''' </summary>
        Sub SetVMC(ByVal index As Integer, ByVal value As TermiteDecimalMC)

        ''' <summary>
        ''' Sets the value at the element specified by timestamp with a TermiteDecimalMC.
        ''' </summary>
        Sub SetVMC(ByVal tstamp As Date, ByVal value As TermiteDecimalMC)

        ''' <summary>
        ''' Gets or sets the number of digits to be used to round values in this DPA.
        ''' </summary>
        Property RoundingDigits() As Nullable(Of Integer)

        ''' <summary>
        ''' Rounds all values in the DPA, using the RoundingDigits property.
        ''' </summary>
        Sub RoundAllValues()

        ''' <summary>
        ''' Rounds all values in the DPA to the specified number of digits after the decimal point.
        ''' </summary>
        Sub RoundAllValues(ByVal digits As Integer)

        ''' <summary>
        ''' Sets the rounding digits using the numeric format string.
        ''' </summary>
        Sub SetRoundingDigits(ByVal formatString As String)

        ''' <summary>
        ''' Returns true if all values are zero or Nothing.
        ''' </summary>
        ''' <remarks>Useful for determining if a DPA has no data.</remarks>
        Function AreAllValuesNullOrZero() As Boolean

        ''' <summary>
        ''' Returns true if any value is not zero or nothing.
        ''' </summary>
        ''' <remarks>Useful for determining if a DPA has any data.</remarks>
        Function IsAnyValueNonZero() As Boolean

    End Interface
End Namespace
