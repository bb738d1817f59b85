Imports System.Globalization

''' <summary>
''' The value of one register: ArrayLength elements of one hardware data type, addressed by
''' element index (and member index, -1 for none). Values are kept as they are given.
''' </summary>
Public Class IOSDataClass

    Private ReadOnly mDescription As String
    Private ReadOnly mHWDataType As HardwareDataTypeID
    Private ReadOnly mValues() As Object
    Private mDataChangedFlag As Boolean

    ''' <summary>A length below 1 holds one element.</summary>
    Public Sub New(ByVal description As String, ByVal hwDataType As HardwareDataTypeID, ByVal arrayLength As Integer)
        mDescription = description
        mHWDataType = hwDataType
        ReDim mValues(Math.Max(1, arrayLength) - 1)
    End Sub

    Public ReadOnly Property Description As String
        Get
            Return mDescription
        End Get
    End Property

    Public ReadOnly Property HWDataType As HardwareDataTypeID
        Get
            Return mHWDataType
        End Get
    End Property

    Public ReadOnly Property HWDataTypeName As String
        Get
            Return HardwareDataTypeFunctions.GetHardwareDataTypeNameForID(mHWDataType)
        End Get
    End Property

    Public ReadOnly Property ArrayLength As Integer
        Get
            Return mValues.Length
        End Get
    End Property

    Public ReadOnly Property HasMultipleElements As Boolean
        Get
            Return mValues.Length > 1
        End Get
    End Property

    Public ReadOnly Property IsUDT As Boolean
        Get
            Return HardwareDataTypeFunctions.IsHardwareDataTypeIDaUDT(mHWDataType)
        End Get
    End Property

    ''' <summary>Members per element; 0 for a type that is not a UDT.</summary>
    Public ReadOnly Property UDTMemberCount As Integer
        Get
            Return 0
        End Get
    End Property

    Public Function IsString() As Boolean
        Return HardwareDataTypeFunctions.IsHardwareDataTypeAnyString(mHWDataType)
    End Function

    Default Public Property Item(ByVal index As Integer, Optional ByVal memberIndex As Integer = -1) As Object
        Get
            Return Value(index, memberIndex)
        End Get
        Set(ByVal v As Object)
            Value(index, memberIndex) = v
        End Set
    End Property

    ''' <summary>
    ''' Element index (first element by default); a member index applies to UDT types only.
    ''' Storing a value that differs from the one held sets DataChangedFlag.
    ''' </summary>
    Public Property Value(Optional ByVal index As Integer = 0, Optional ByVal memberIndex As Integer = -1) As Object
        Get
            Return mValues(index)
        End Get
        Set(ByVal v As Object)
            If Not Object.Equals(mValues(index), v) Then mDataChangedFlag = True
            mValues(index) = v
        End Set
    End Property

    ''' <summary>Empties every element.</summary>
    Public Sub ClearData()
        For i As Integer = 0 To mValues.Length - 1
            Value(i) = Nothing
        Next
    End Sub

    Public ReadOnly Property DataChangedFlag As Boolean
        Get
            Return mDataChangedFlag
        End Get
    End Property

    Public Sub ResetDataChangedFlag()
        mDataChangedFlag = False
    End Sub

    ''' <summary>
    ''' Nothing when the element is empty or not a number; True and False give 1 and 0.
    ''' </summary>
    Public Function GetNumericValue(ByVal index As Integer, ByVal memberIndex As Integer) As Decimal?
        Dim v As Object = Value(index, memberIndex)
        If v Is Nothing Then Return Nothing
        If TypeOf v Is Boolean Then Return If(CBool(v), 1D, 0D)
        Dim d As Decimal
        If Decimal.TryParse(Convert.ToString(v, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
        Return Nothing
    End Function

    ''' <summary>
    ''' Nothing when the element is empty or cannot be read as True or False; a number is True
    ''' when it is not zero.
    ''' </summary>
    Public Function GetBooleanValue(ByVal index As Integer, ByVal memberIndex As Integer) As Boolean?
        Dim v As Object = Value(index, memberIndex)
        If v Is Nothing Then Return Nothing
        If TypeOf v Is Boolean Then Return CBool(v)
        Dim n As Decimal? = GetNumericValue(index, memberIndex)
        If n.HasValue Then Return n.Value <> 0
        Dim b As Boolean
        If Boolean.TryParse(v.ToString(), b) Then Return b
        Return Nothing
    End Function

    ''' <summary>The text of the last element; Nothing when it is empty.</summary>
    Public Overrides Function ToString() As String
        Dim v As Object = mValues(mValues.Length - 1)
        Return If(v Is Nothing, Nothing, v.ToString())
    End Function

    ''' <summary>As ToString, with numbers written the en-US way.</summary>
    Public Function ToStringUsingEnUsCulture() As String
        Dim v As Object = mValues(mValues.Length - 1)
        Return If(v Is Nothing, Nothing, Convert.ToString(v, CultureInfo.GetCultureInfo("en-US")))
    End Function

End Class
