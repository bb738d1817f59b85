Option Strict On
Option Explicit On
Option Infer Off

Imports Lantarel.Breeze.DataSubst.CDSDefs

''' <summary>
'''     CDSMonitorData class holds one point of monitor data (replacing a simple object).
''' </summary>
Public Class CDSMonitorData
    Implements ICloneable

    ' Contains the actual data value
    Private objValue As Object
    ' Determines if the value has been replaced.
    Private intTag As Integer

    ' Class methods

    ''' <summary>
    '''     Create empty MD object.
    ''' 
    ''' </summary>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Public Sub New()
        ' A new point starts as Missing with no value; the merge relies on this when it fills
        ' gaps.
        objValue = Nothing
        intTag = CDSValidityTags.Missing
    End Sub
    ''' <summary>
    '''     Create an MD object with properties set to input values.
    ''' </summary>
    ''' <param name="objNewValue">New value for MD object.</param>
    ''' <param name="intNewTag">New tag value.</param>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Public Sub New(ByVal objNewValue As Object, ByVal intNewTag As CDSValidityTags)
        objValue = objNewValue
        intTag = CInt(intNewTag)
    End Sub

    ' Class properties

    ''' <summary>
    '''     Property to get/set the value of the MonitorData object.
    ''' </summary>
    Public Property Value() As Object
        Get
            Return objValue
        End Get
        Set(ByVal objNewValue As Object)
            objValue = objNewValue
        End Set
    End Property

    ''' <summary>
    '''     Get/set property of status tag.  Will return Missing if not set.
    ''' </summary>
    ''' <remarks>
    '''     Use the IsTagReplaced property to return status of tag.
    ''' </remarks>
    Public Property Tag() As Integer
        Get
            Return intTag
        End Get
        Set(ByVal intNewValue As Integer)
            intTag = intNewValue
        End Set
    End Property

    ''' <summary>
    '''     Get/set based on enumerated values of valid/invalid tags.
    ''' </summary>
    Public Property Validity() As CDSValidityTags
        Get
            ' Once replaced, the tag holds a replace method rather than a validity, so the getter
            ' reports Good instead of casting that method to a validity value. The setter writes
            ' straight to the tag and overwrites any stored replace method.
            If IsTagReplaced Then
                Return CDSValidityTags.Good
            Else
                Return CType(intTag, CDSValidityTags)
            End If
        End Get
        Set(ByVal intNewValidity As CDSValidityTags)
            intTag = CInt(intNewValidity)
        End Set
    End Property

    ''' <summary>
    '''     True if intTag value is CDSValidityTags.Good, false otherwise.
    ''' </summary>
    Public ReadOnly Property IsTagGood() As Boolean
        Get
            Return intTag = CDSValidityTags.Good
        End Get
    End Property


    ''' <summary>
    '''     True if Value is numeric and validation tag is Good.
    ''' </summary>
    Public ReadOnly Property IsTagGoodWithNumber() As Boolean
        Get
            ' And evaluates both operands, so IsNumeric always runs; a Nothing value is not
            ' numeric and yields False.
            Return intTag = CDSValidityTags.Good And IsNumeric(objValue)
        End Get
    End Property

    ''' <summary>
    '''     True if intTag value is CDSValidityTags.Down.
    ''' </summary>
    Public ReadOnly Property IsTagDown() As Boolean
        Get
            Return intTag = CDSValidityTags.Down
        End Get
    End Property


    ''' <summary>
    '''     True if invalid and monitor is had long term data.
    ''' </summary>
    ''' <remarks>
    '''     If this property is true then we should look at the Value property to see what value MD objects have been set to.
    ''' </remarks>
    Public ReadOnly Property IsTagInvalid() As Boolean
        Get
            ' Missing, NonReplaceable and every replace method all count as invalid here; only
            ' Good and Down do not.
            Return Not (IsTagGood Or IsTagDown)
        End Get
    End Property


    ''' <summary>
    '''     True if validation status is not replaceable.
    ''' </summary>
    ''' <remarks>
    '''     If this property is true then we should look at the Value property to see what reason the value is now non-replaceable.
    ''' </remarks>
    Public ReadOnly Property IsTagNonReplaceable() As Boolean
        Get
            Return intTag = CDSValidityTags.NonReplaceable
        End Get
    End Property


    ''' <summary>
    '''     True if invalid DataValue has been replaced.
    ''' </summary>
    Public ReadOnly Property IsTagReplaced() As Boolean
        Get
            ' A tag counts as replaced when it is neither Good, Down, Missing nor NonReplaceable,
            ' and any other value is read as a CDSReplaceTags member. The replace tag values must
            ' therefore never equal any of those four validity values, or a replaced point would
            ' be misread as valid, down or missing.
            Return IsTagInvalid And (intTag <> CDSValidityTags.Missing AndAlso intTag <> CDSValidityTags.NonReplaceable)
        End Get
    End Property
    ''' <summary>
    '''     Returns the missing replace method (Average or Maximum) if the tag value has been replaced.  Actually the tag contains the replacement method instead of the validity assigned to the missing values.  Otherwise this property returns NotReplaced.
    ''' </summary>
    Public ReadOnly Property ReplaceMethod() As CDSReplaceTags
        Get
            If IsTagReplaced Then
                ' This cast is meaningful only because IsTagReplaced has already ruled out the
                ' four validity values.
                Return CType(intTag, CDSReplaceTags)
            Else
                Return CDSReplaceTags.NotReplaced
            End If
        End Get
    End Property

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    '''     Method to clone an entirely new MD object and returns a reference to that object.
    ''' </summary>
    Public Function Clone() As CDSMonitorData
        ' MemberwiseClone is a shallow copy: the clone shares the same Value object. Boxed numbers
        ' and strings cannot be changed in place, but a mutable value changed through one point is
        ' seen through the other.
        Dim mdClone As New CDSMonitorData
        mdClone = CType(MemberwiseClone(), CDSMonitorData)
        Return mdClone
    End Function
End Class

''' <summary>
'''     Represent regularly incremental monitor data values.
''' </summary>
Public Class CDSMonitorDataArray

    ' The index value if used in a dictionary
    Private mKey As String

    ' Basis for synching with all other data in substitution 
    Private dtmStartTime As Date

    ' Data intervals -- typically hours or multiples which should divide evenly into 24.
    Private intSecondsInterval As Integer

    ' Data length.
    Private intDataCount As Integer

    ' Values for data
    Private mdaMonitorData() As CDSMonitorData

    ' Class methods

    ''' <summary>
    '''     Create an empty MDArray object.
    ''' </summary>
    Public Sub New(Optional ByVal key As String = "")
        mKey = key
        intSecondsInterval = 3600
        intDataCount = 0
    End Sub
    ''' <summary>
    '''     Create an MDArray object with properties set to input values.
    ''' </summary>
    Public Sub New(ByVal dtmNewStartTime As Date, Optional ByVal intNewSecondsInterval As Integer = 3600, Optional ByVal intNewDataCount As Integer = 0, Optional ByVal key As String = "")

        mKey = key
        dtmStartTime = dtmNewStartTime
        intSecondsInterval = intNewSecondsInterval
        intDataCount = intNewDataCount
        ' With a count of zero no array is allocated, and DataCount then reports 0 because it
        ' treats an unallocated array as empty.
        If intDataCount > 0 Then
            ' Slots start as Nothing until StoreByIndex, ChangeAllTagsToDown or MergeDataArrays
            ' fills them.
            ReDim Preserve mdaMonitorData(intDataCount - 1)
        End If

    End Sub

    ' Class properties

    ''' <summary>
    '''     Get property defining dictionary index key.
    ''' </summary>
    Public ReadOnly Property Key() As String
        <DebuggerStepThrough()> Get
            Return mKey
        End Get
    End Property
    ''' <summary>
    '''     Set up the object for data being stored.
    ''' </summary>
    Public Sub SetUp(ByVal dtmNewStartTime As Date, Optional ByVal intNewSecondsInterval As Integer = 3600, Optional ByVal intNewDataCount As Integer = 0)

        dtmStartTime = dtmNewStartTime
        intSecondsInterval = intNewSecondsInterval
        intDataCount = intNewDataCount
        If intDataCount > 0 Then
            ' Preserve keeps existing points when the count grows and drops the tail when it
            ' shrinks. The start time and interval change without moving stored points, so
            ' existing slots are read against the new timing.
            ReDim Preserve mdaMonitorData(intDataCount - 1)
        End If

    End Sub
    ''' <summary>
    '''     Get/set property containing start time for data storage.
    ''' </summary>
    Public Property StartTime() As Date
        Get
            Return dtmStartTime
        End Get
        Set(ByVal dtmNewStartTime As Date)
            dtmStartTime = dtmNewStartTime
        End Set
    End Property
    ''' <summary>
    '''     Get/set property for lenth of data intervals located in arrays.
    ''' </summary>
    Public Property SecondsInterval() As Integer
        Get
            Return intSecondsInterval
        End Get
        Set(ByVal intNewInterval As Integer)
            intSecondsInterval = intNewInterval
        End Set
    End Property
    ''' <summary>
    '''     Get/set defined number of data values in arrays.
    ''' </summary>
    Public Property DataCount() As Integer
        Get
            If mdaMonitorData Is Nothing Then
                Return 0
            Else
                Return intDataCount
            End If
        End Get
        Set(ByVal intNewDataCount As Integer)
            intDataCount = intNewDataCount
            ' A count of zero gives a zero-length array rather than Nothing.
            ReDim Preserve mdaMonitorData(0 To intDataCount - 1)
        End Set
    End Property
    ''' <summary>
    '''     Gets the end time of the monitor data array.
    ''' </summary>
    Public ReadOnly Property EndTime() As Date
        Get
            If DataCount > 0 Then
                ' EndTime is the timestamp of the last slot, not the end of its interval. Example:
                ' start 00:00, interval 3600 and 24 values give 23:00.
                Return dtmStartTime.AddSeconds((DataCount - 1) * intSecondsInterval)
            Else
                Return dtmStartTime
            End If
        End Get
    End Property

    ' Utility methods

    ''' <summary>
    '''     Takes an index value and returns the associated date value based on start time and second interval period.
    ''' </summary>
    Public Function IndexToDate(ByVal intIndex As Integer) As Date
        ' No bounds check is made, so negative or past-end indexes still produce a date.
        Return dtmStartTime.AddSeconds(intIndex * intSecondsInterval)
    End Function
    ''' <summary>
    '''     Takes a datetime created from inputs and finds associated data array index value based on start time and second intervals.
    ''' </summary>
    Public Function DateToIndex(ByVal dtmDate As Date) As Integer
        ' CInt rounds the elapsed seconds, then \ truncates toward zero. Example: start 00:00,
        ' interval 3600, date 02:59 gives 10740 \ 3600 = 2. A date less than one interval before
        ' the start also gives 0, not -1, so callers must compare the date with StartTime
        ' themselves. Spans whose seconds exceed the Integer range, about 68 years, overflow CInt.
        Return CInt(dtmDate.Subtract(dtmStartTime).TotalSeconds) \ intSecondsInterval
    End Function
    ''' <summary>
    '''     Assign CDS_DOWN_TAG to the data array monitor data object's tag value.
    ''' </summary>
    Public Sub ChangeAllTagsToDown()
        Dim i As Integer

        ' If this array has not be initialized (uses "Nothing" as flag),
        ' then initialize with tags set to Down and values Nothing.
        ' Otherwise we can just go through the array and set the tag, filling any slot still
        ' Nothing (SetUp or DataCount may have grown the array).
        If DataCount = 0 OrElse mdaMonitorData(0) Is Nothing Then
            Dim mdTemp As CDSMonitorData
            For i = 0 To DataCount - 1
                mdTemp = New CDSMonitorData
                mdTemp.Validity = CDSValidityTags.Down
                ' StoreByIndex stores a clone, so the temporary object itself is never placed in
                ' the array.
                StoreByIndex(i, mdTemp)
            Next i
        Else
            For i = 0 To DataCount - 1
                If mdaMonitorData(i) Is Nothing Then mdaMonitorData(i) = New CDSMonitorData
                mdaMonitorData(i).Validity = CDSValidityTags.Down
            Next i
        End If

    End Sub
    ''' <summary>
    '''     Store an MD object in the MDArray at the spot pointed to by the index.
    ''' </summary>
    ''' <param name="intIndex">Index value, pointing to a spot in the array, to store MD object.</param>
    ''' <param name="mdData">MD object to store.</param>
    Public Sub StoreByIndex(ByVal intIndex As Integer, ByVal mdData As CDSMonitorData)

        If intIndex >= 0 And intIndex < DataCount Then
            Dim mdClone As New CDSMonitorData
            ' A clone is stored so that later changes to the caller's object do not reach the
            ' array. An out-of-range index stores nothing and only raises CDS-D001.
            mdClone = mdData.Clone
            mdaMonitorData(intIndex) = mdClone
        Else
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "MDArray: StoreByIndex", "CDS-D001", "Index out of range.  " & intIndex & " not between [0," & CStr(DataCount - 1) & "].")
        End If

    End Sub
    ''' <summary>
    '''     Takes an index value intended to point to the position within the array of MD objects and returns that item.
    ''' </summary>
    Public Function RetrieveByIndex(ByVal intIndex As Integer) As CDSMonitorData
        If intIndex >= 0 And intIndex < DataCount Then
            ' The stored object itself is returned, not a copy, so changes made by the caller
            ' alter the array contents.
            Return mdaMonitorData(intIndex)
        Else
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "MDArray: RetrieveByIndex", "CDS-D002", "Index out of range.  " & intIndex & " not between [0," & CStr(DataCount - 1) & "].")
            Return Nothing
        End If

    End Function
    ''' <summary>
    '''     Merge two MDArrays into one, should be sized large enough to hold both the current and new data to be merged.
    ''' </summary>
    Public Function MergeDataArrays(ByVal mdaData As CDSMonitorDataArray) As Boolean

        If mdaData Is Nothing OrElse mdaData.DataCount = 0 Then
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "MDArray: MergeDataArrays", "CDS-D006", "Attempting to merge data array without any data.")
            Return False
        End If

        Dim i As Integer
        Dim dtmStart, dtmStop As Date
        Dim intStart, intLength As Integer
        Dim mdNew As CDSMonitorData
        Dim mdaNew() As CDSMonitorData = Nothing

        ' Determine all first and last datetimes from the two arrays; an array without points
        ' has no span of its own, so the input's span is taken.
        If DataCount > 0 AndAlso StartTime <= mdaData.StartTime Then
            dtmStart = dtmStartTime
        Else
            dtmStart = mdaData.StartTime
        End If
        If DataCount > 0 AndAlso EndTime >= mdaData.EndTime Then
            dtmStop = EndTime
        Else
            dtmStop = mdaData.EndTime
        End If

        ' Return false is the input is not in sync with the stored data.  In this case we don't mix
        ' oil and water...we need to log an error somewhere.
        If CInt(dtmStop.Subtract(dtmStart).TotalSeconds) Mod intSecondsInterval <> 0 OrElse mdaData.SecondsInterval <> intSecondsInterval OrElse (DataCount > 0 AndAlso CInt(mdaData.StartTime.Subtract(dtmStartTime).TotalSeconds) Mod intSecondsInterval <> 0) Then
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "MDArray: MergeDataArrays", "CDS-D003", "Interval periods between input arrays are inconsistent.  Start times: " & StartTime & "-" & mdaData.StartTime & ".  Intervals: " & SecondsInterval & "-" & mdaData.SecondsInterval & ".")
            Return False
        End If

        ' Otherwise, create a temp data array. Calculate its length.
        intLength = CInt(dtmStop.Subtract(dtmStart).TotalSeconds) \ intSecondsInterval + 1
        ReDim Preserve mdaNew(0 To intLength - 1)

        ' Then put this data, and then input data into this array.
        If DataCount > 0 Then
            intLength = DataCount
            intStart = CInt(dtmStartTime.Subtract(dtmStart).TotalSeconds) \ intSecondsInterval
            Array.Copy(mdaMonitorData, 0, mdaNew, intStart, intLength)
        End If
        intLength = mdaData.DataCount
        ' The input is copied after this array's data, so where both cover the same slot the
        ' input's point wins. In the example, this array lands at slots 0 to 2 and the input at 2
        ' to 4, so slot 2 comes from the input.
        intStart = CInt(mdaData.StartTime.Subtract(dtmStart).TotalSeconds) \ intSecondsInterval
        ' Array.Copy copies references, so the merged array shares point objects with mdaData, and
        ' changes through either array show in both.
        Array.Copy(mdaData.mdaMonitorData, 0, mdaNew, intStart, intLength)

        ' Fill in any Nothings with empty data objects
        For i = 0 To mdaNew.Length - 1
            If mdaNew(i) Is Nothing Then
                mdNew = New CDSMonitorData
                mdaNew(i) = mdNew
            End If
        Next i

        ' Assign the temp values to the passed reference to "this", and then the return value
        dtmStartTime = dtmStart
        intDataCount = mdaNew.Length
        mdaMonitorData = mdaNew
        Return True

    End Function

End Class


''' <summary>
'''     Group collections of monitor data arrays being stored into dictionary and provide methods for retrieving the collections and changing dictionary key references.
''' </summary>
Public Class CDSMonitorDataArrayDictionary
    Inherits System.Collections.DictionaryBase

    ''' <summary>
    '''     Class methods.
    ''' </summary>
    Public Sub New()
    End Sub

    <DebuggerStepThrough()> Public Sub Add(ByVal mda As CDSMonitorDataArray)
        ' The array's own Key is the dictionary key, so two arrays with the same key cannot both
        ' be added; the second Add throws.
        Dictionary.Add(mda.Key, mda)
    End Sub
    <DebuggerStepThrough()> Public Function Contains(ByVal key As String) As Boolean
        Return (Dictionary.Contains(key))
    End Function


    ''' <summary>
    '''     Get monitor data based on unique dictionary key index.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String) As CDSMonitorDataArray
        Get
            Try
                Return CType(Dictionary.Item(key), CDSMonitorDataArray)
            Catch eOut As ArgumentOutOfRangeException
                Throw New Exception("No item with key=""" & key & """ exists in the dictionary [CDS-D007]", eOut)
            End Try
        End Get
    End Property
    Public ReadOnly Property ItemOrNothing(ByVal key As String) As CDSMonitorDataArray
        <DebuggerStepThrough()> Get
            Try
                Return CType(Dictionary.Item(key), CDSMonitorDataArray)
            Catch eOut As Exception
                Return Nothing
            End Try
        End Get
    End Property
    Public Sub Remove(ByVal key As String)
        Dictionary.Remove(key)
    End Sub
    Public ReadOnly Property Keys() As ICollection
        Get
            Return Dictionary.Keys
        End Get
    End Property

End Class


''' <summary>
'''     CDSSubstitutionData class holds one substitution data point.
''' </summary>
Public Class CDSSubstitutionData
    Implements ICloneable, IComparable
    ' Contains the timestamp for the data point
    Private dtmTimeStamp As Date
    ' Contains the raw value for the substitution data point 
    Private mdPreviousData As CDSMonitorData
    ' Contains the substituted value for the substituted data point 
    Private mdSubstitutedData As CDSMonitorData
    ' Contains the availability factor associated with the substituted data point 
    Private dblAvailability As Double
    ' Contains the load for the substitution data point 
    Private intLoad As Integer
    ' Determines if the data was generated by a cofire unit
    Private blnCofired As Boolean
    ' Fuel ID for cofire cases
    Private intFuelID As Integer

    ''' <summary>
    '''     Create blank substitution data picture.
    ''' </summary>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Public Sub New()

    End Sub
    ''' <summary>
    '''     Create an MD object with properties set to input values.
    ''' </summary>
    ''' <param name="dtmNewTimeStamp">Time stamp for the data point.</param>
    ''' <param name="mdNewPrevious">Raw value for data point.</param>
    ''' <param name="mdNewSubstituted">Substituted value for data point.</param>
    ''' <param name="dblNewAvailability">Availability percent associated with substituted data.</param>
    ''' <param name="intNewLoad">Load associated with data point.</param>
    ''' <param name="blnNewCoFire">Determines whether data was generated by cofire unit.</param>
    ''' <param name="intNewFuelID">Fuel ID for cofire cases</param>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Public Sub New(ByVal dtmNewTimeStamp As Date, ByVal mdNewPrevious As CDSMonitorData, ByVal mdNewSubstituted As CDSMonitorData, ByVal dblNewAvailability As Double, ByVal intNewLoad As Integer, ByVal blnNewCoFire As Boolean, ByVal intNewFuelID As Integer)
        dtmTimeStamp = dtmNewTimeStamp
        mdPreviousData = mdNewPrevious
        mdSubstitutedData = mdNewSubstituted
        dblAvailability = dblNewAvailability
        intLoad = intNewLoad
        blnCofired = blnNewCoFire
        intFuelID = intNewFuelID
    End Sub

    ''' <summary>
    '''     Get/set property defining date of data point.
    ''' </summary>
    Public Property TimeStamp() As Date
        Get
            Return dtmTimeStamp
        End Get
        Set(ByVal dtmNewValue As Date)
            dtmTimeStamp = dtmNewValue
        End Set
    End Property
    ''' <summary>
    '''     Get/set property for the substituted data point type.
    ''' </summary>
    Public Property PreviousData() As CDSMonitorData
        Get
            Return mdPreviousData
        End Get
        Set(ByVal mdNewPrevious As CDSMonitorData)
            mdPreviousData = mdNewPrevious
        End Set
    End Property
    ''' <summary>
    '''     Get/set property defining substituted data point object.
    ''' </summary>
    Public Property ReplacedData() As CDSMonitorData
        Get
            Return mdSubstitutedData
        End Get
        Set(ByVal mdNewSubstituted As CDSMonitorData)
            mdSubstitutedData = mdNewSubstituted
        End Set
    End Property
    ''' <summary>
    '''     Get/set property defining data point availability value.
    ''' </summary>
    Public Property Availability() As Double
        Get
            Return dblAvailability
        End Get
        Set(ByVal dblNewAvailability As Double)
            dblAvailability = dblNewAvailability
        End Set
    End Property
    ''' <summary>
    '''     Get/set property defining substitution data load value.
    ''' </summary>
    ''' <remarks>
    '''     The load is not used in Substitution Data Summary. This is why this property read/write is here only.
    ''' </remarks>
    Public Property Load() As Integer
        Get
            Return intLoad
        End Get
        Set(ByVal intNewLoad As Integer)
            intLoad = intNewLoad
        End Set
    End Property
    ''' <summary>
    '''     Get/set property defining cofire status of data point.
    ''' </summary>
    Public Property IsCoFire() As Boolean
        Get
            Return blnCofired
        End Get
        Set(ByVal blnNewCoFire As Boolean)
            blnCofired = blnNewCoFire
        End Set
    End Property

    ''' <summary>
    '''     Get/set FuelID property which may be used by cofire units
    ''' </summary>
    Public Property FuelID() As Integer
        Get
            Return intFuelID
        End Get
        Set(ByVal intNewFuelID As Integer)
            intFuelID = intNewFuelID
        End Set
    End Property

    Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    '''     Make a copy of the existing substitution data.
    ''' </summary>
    Public Function Clone() As CDSSubstitutionData
        Dim sdClone As New CDSSubstitutionData
        ' Shallow copy: the previous and replaced point objects are shared with the original, not
        ' cloned.
        sdClone = CType(MemberwiseClone(), CDSSubstitutionData)
        Return sdClone
    End Function

    ''' <summary>
    '''     Returns an ordinal value indicating if this substitution data is equal to (0),
    '''     occurred before (negative number) or after (positive number), would be listed after, the substitution data object
    '''     passed to this method.
    ''' </summary>
    ''' <param name="obj">Substitution data object which is being compared to the
    '''         substitution data object performing this method.</param>
    ''' <remarks>
    '''     Uses timestamps, onlyt.
    '''     Used for sorting substitution data objects.
    ''' </remarks>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        ' A Nothing or foreign object compares as smaller, so this object sorts after it.
        If obj Is Nothing Or Not (TypeOf obj Is CDSSubstitutionData) Then Return 1

        Dim sdToCompare As CDSSubstitutionData = CType(obj, CDSSubstitutionData)
        Dim tsDiff As TimeSpan = Me.dtmTimeStamp.Subtract(sdToCompare.dtmTimeStamp)

        ' Timestamps within 3 seconds of each other count as the same time, and FuelID then
        ' decides the order. Example: 10:00:00 with FuelID 2 and 10:00:02 with FuelID 1 sort with
        ' FuelID 1 first.
        If tsDiff.TotalSeconds > 3 Then
            Return 1
        ElseIf tsDiff.TotalSeconds < -3 Then
            Return -1
        Else
            If Me.intFuelID > sdToCompare.intFuelID Then
                Return 1
            ElseIf Me.intFuelID < sdToCompare.intFuelID Then
                Return -1
            Else
                Return 0
            End If
        End If

    End Function


End Class

''' <summary>
'''     Store results from substitution data results in an collection.
''' </summary>
Public Class CDSSubstitutionDataArray
    Implements System.Collections.IEnumerable
    ' Substitution data array length
    Private intDataCount As Integer
    ' Substitution data array, empty until DataCount is set, so a new array enumerates as empty
    Private sdaSubstitutionData() As CDSSubstitutionData = {}

    ''' <summary>
    '''     Basic class methods.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    '''     Get/set property defining number of substititution data points in class.
    ''' </summary>
    Public Property DataCount() As Integer
        Get
            If sdaSubstitutionData Is Nothing Then
                Return 0
            Else
                Return intDataCount
            End If
        End Get
        Set(ByVal intNewValue As Integer)
            intDataCount = intNewValue
            'Initialize SDArray
            ReDim Preserve sdaSubstitutionData(intDataCount - 1)
        End Set
    End Property

    ''' <summary>
    '''     Class methods.
    ''' </summary>
    Public Sub StoreByIndex(ByVal intIndex As Integer, ByVal sdData As CDSSubstitutionData)
        If intIndex >= 0 And intIndex < DataCount Then
            Dim sdClone As New CDSSubstitutionData
            ' The clone is shallow, so its previous and replaced points are still shared with
            ' sdData.
            sdClone = sdData.Clone
            sdaSubstitutionData(intIndex) = sdClone
        Else
            'Index is out of range.
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SDArray: StoreByIndex", "CDS-D004", "Index out of range.  " & intIndex & " not between [0," & CStr(DataCount - 1) & "].")
        End If
    End Sub

    ''' <summary>
    '''     Retrieve substitution data based on array index.
    ''' </summary>
    Public Function RetrieveByIndex(ByVal intIndex As Integer) As CDSSubstitutionData
        ' The bound here is the actual array length rather than DataCount.
        If intIndex >= 0 And intIndex < sdaSubstitutionData.Length Then
            Return sdaSubstitutionData(intIndex)
        Else
            'Index is out of range.
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "SDArray: RetrieveByIndex", "CDS-D005", "Index out of range.  " & intIndex & " not between [0," & CStr(DataCount - 1) & "].")
            Return Nothing
        End If
    End Function

    ''' <summary>
    '''     Sort data in substitution data array.
    ''' </summary>
    Friend Sub Sort()
        ' Do this only if there is at least one element in the SDArray
        If Not (sdaSubstitutionData Is Nothing) Then
            ' Call system sort.
            System.Array.Sort(sdaSubstitutionData)
        End If
    End Sub

    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' The raw array is enumerated, so slots never filled appear as Nothing.
        Return sdaSubstitutionData.GetEnumerator
    End Function
End Class
