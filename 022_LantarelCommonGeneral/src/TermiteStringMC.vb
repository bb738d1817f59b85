' Pairs a string with a monitor code so text values can carry a code. Converting from String
' attaches MC_Normal, and converting back drops the code. Ordering and equality between two
' instances both go through CompareToOfT, which compares the text first and the code's integer
' value second.
Namespace Lantarel.Common.General
    ''' <summary>
    ''' String value with a monitor code.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("Value = {ToStringForDebugger}")> _
    Public Structure TermiteStringMC
        Implements System.IComparable, System.IComparable(Of TermiteStringMC), System.ICloneable, IMonitorCode

        Private mValue As String
        Private mMC As MCFunctions.MCEnum

        ''' <summary>
        ''' A value built from a string alone gets MC_Normal. A default-initialised structure
        ''' instead holds a Nothing value and the enum member whose underlying value is zero.
        ''' </summary>
        Public Sub New(ByVal s As String)
            mValue = s
            mMC = MCFunctions.MCEnum.MC_Normal
        End Sub

        Public Sub New(ByVal s As String, ByVal monitorCode As MCFunctions.MCEnum)
            mValue = s
            mMC = monitorCode
        End Sub

        Public Shared Widening Operator CType(ByVal x As String) As TermiteStringMC
            Return New TermiteStringMC(x)
        End Operator

        ''' <summary>
        ''' This is Narrowing because the monitor code is lost in the conversion.
        ''' </summary>
        Public Shared Narrowing Operator CType(ByVal x As TermiteStringMC) As String
            Return x.Value
        End Operator

        ''' <summary>
        ''' Gets or sets the monitor code.
        ''' </summary>
        Public Property MC() As MCFunctions.MCEnum Implements IMonitorCode.MC
            Get
                Return mMC
            End Get
            Set(ByVal value As MCFunctions.MCEnum)
                mMC = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the string value.
        ''' </summary>
        Public Property Value() As String
            Get
                Return mValue
            End Get
            Set(ByVal value As String)
                mValue = value
            End Set
        End Property

        ''' <summary>
        ''' Another TermiteStringMC must match in both text and code. Any other object is compared
        ''' by its ToString text, so a plain String "abc" equals an instance holding "abc" under any
        ''' code, and a Nothing value matches "".
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            ElseIf TypeOf obj Is TermiteStringMC Then
                Return Me.CompareToOfT(CType(obj, TermiteStringMC)) = 0
            Else
                Return ToString() = obj.ToString()
            End If
        End Function

        <System.Diagnostics.DebuggerStepThrough()> _
        Public Overrides Function ToString() As String
            If mValue Is Nothing Then
                Return ""
            Else
                Return mValue
            End If
        End Function

        Private ReadOnly Property ToStringForDebugger() As String
            Get
                ' Shows the code as two digits, so code 3 appears as "03".
                Return String.Format("{0}, MC {1:00}", mValue, CInt(mMC))
            End Get
        End Property

        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            ' Nothing sorts before every instance, so this returns 1. Any other type throws
            ' instead of being compared.
            If obj Is Nothing Then
                Return 1
            Else
                If Not (TypeOf obj Is TermiteStringMC) Then
                    Throw New System.ArgumentException("Object is not a TermiteStringMC [CGL-0046]")
                End If
                Return CompareToOfT(CType(obj, TermiteStringMC))
            End If
        End Function

        Public Function CompareToOfT(ByVal other As TermiteStringMC) As Integer
            ' String.Compare uses the current culture and ranks Nothing below any string. Equal
            ' text falls through to the code comparison.
            Dim Result As Integer = String.Compare(mValue, other.mValue)
            If Result = 0 Then
                Result = CInt(mMC).CompareTo(CInt(other.MC))
            End If
            Return Result
        End Function

        Private Function IComparableOfT_CompareTo(ByVal other As TermiteStringMC) As Integer Implements System.IComparable(Of TermiteStringMC).CompareTo
            Return Me.CompareToOfT(other)
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Copies both fields into a new boxed structure, which shares the same string
            ' instance.
            Return New TermiteStringMC(mValue, mMC)
        End Function

    End Structure
End Namespace
