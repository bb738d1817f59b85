Imports System.Data.SqlTypes

Namespace Lantarel.Common.General
''' <summary>
''' A nullable Decimal for database values, where mValue set to Nothing is the Null state. A default
''' or uninitialised instance is therefore Null. The debugger shows Null as empty, because a
''' Nullable without a value formats as an empty string.
''' </summary>
<DebuggerDisplay("Value = {ToStringForDebugger}")> _
Public Structure TermiteDecimal
	Implements INullable, IComparable, IComparable(Of TermiteDecimal), IFormattable, ICloneable

#Region "Private data"
	Private mValue As Decimal? 'Underlying value
#End Region

#Region "Public constants"
	''' <summary>
	''' Never assigned, so it holds the default instance, which is Null.
	''' </summary>
	Public Shared ReadOnly Null As TermiteDecimal
	''' <summary>
	''' These three go through the widening conversion from Decimal, so none of them is Null.
	''' </summary>
	Public Shared Shadows ReadOnly MinValue As TermiteDecimal = [Decimal].MinValue
	Public Shared Shadows ReadOnly MaxValue As TermiteDecimal = [Decimal].MaxValue
	Public Shared Shadows ReadOnly Zero As TermiteDecimal = [Decimal].Zero
#End Region

#Region "Operators"
	''' <summary>
	''' Converts a SqlDecimal to a TermiteDecimal.
	''' </summary>
	''' <param name="x">The SqlDecimal to be converted.</param>
	''' <returns>A new TermiteDecimal.</returns>
	''' <remarks>If x is SqlDecimal.Null, a TermiteDecimal.Null is returned.</remarks>
	<System.Diagnostics.DebuggerStepThrough()> _
	Public Shared Widening Operator CType(ByVal x As SqlDecimal) As TermiteDecimal
		Return New TermiteDecimal(x)
	End Operator

	''' <summary>
	''' Converts a TermiteDecimal to a SqlDecimal.
	''' </summary>
	''' <param name="x">The TermiteDecimal to be converted.</param>
	''' <returns>A new SqlDecimal.</returns>
	''' <remarks>If x is TermiteDecimal.Null, a SqlDecimal.Null is returned.</remarks>
	<System.Diagnostics.DebuggerStepThrough()> _
	Public Shared Widening Operator CType(ByVal x As TermiteDecimal) As SqlDecimal
		' x.Value is read only after the null check, so no CGL-0052 message is raised here.
		If x.IsNull Then Return SqlDecimal.Null Else Return New SqlDecimal(x.Value)
	End Operator

	''' <summary>
	''' Converts a Decimal to a TermiteDecimal.
	''' </summary>
	''' <param name="x">The Decimal to be converted.</param>
	''' <returns>A new TermiteDecimal.</returns>
	<System.Diagnostics.DebuggerStepThrough()> _
	Public Shared Widening Operator CType(ByVal x As Decimal) As TermiteDecimal
		Return New TermiteDecimal(x)
	End Operator

	''' <summary>
	''' Converts a TermiteDecimal to a Decimal.
	''' </summary>
	''' <param name="x">The TermiteDecimal to be converted.</param>
	''' <returns>a Decimal containing the value of the TermiteDecimal object.</returns>
	''' <remarks>If x.IsNull is True, a SqlNullValueException exception is raised.</remarks>
	Public Shared Narrowing Operator CType(ByVal x As TermiteDecimal) As Decimal
		' The Value getter reports and returns 0, but this conversion throws, so an explicit
		' conversion of Null fails at the point of use.
		If x.IsNull Then Throw New SqlNullValueException("Data is Null. This method or property cannot be called on Null values. [CGL-0051]")
		Return x.Value
	End Operator

	''' <summary>
	''' Converts a Decimal? to a TermiteDecimal.
	''' </summary>
	''' <param name="x">The Decimal? to be converted.</param>
	''' <returns>A new TermiteDecimal.</returns>
	<System.Diagnostics.DebuggerStepThrough()> _
	Public Shared Widening Operator CType(ByVal x As Decimal?) As TermiteDecimal
		Return New TermiteDecimal(x)
	End Operator

	''' <summary>
	''' Converts a TermiteDecimal to a Decimal?.
	''' </summary>
	''' <param name="x">The TermiteDecimal to be converted.</param>
	''' <returns>a Decimal? containing the value of the TermiteDecimal object.</returns>
	''' <remarks>If x.IsNull is True the returned value will be Nothing.</remarks>
	<System.Diagnostics.DebuggerStepThrough()> _
	Public Shared Widening Operator CType(ByVal x As TermiteDecimal) As Decimal?
		' Together with the conversion from Decimal? this round-trips without loss: Null maps to
		' Nothing and back.
		If x.IsNull Then Return Nothing Else Return New Decimal?(x.Value)
	End Operator

	''' <summary>
	''' Converts a String to a TermiteDecimal.
	''' </summary>
	''' <param name="s">The String to be converted.</param>
	''' <returns>A new TermiteDecimal.</returns>
	''' <remarks>If s cannot be converted to a Decimal, the returned value is Null.</remarks>
	Public Shared Narrowing Operator CType(ByVal s As String) As TermiteDecimal
		Dim x As Decimal
		' Decimal.TryParse uses the current culture, so "1,5" may parse as 1.5 or as 15 depending
		' on it. Nothing, empty or unparseable text gives Null rather than an exception.
		If s IsNot Nothing AndAlso Decimal.TryParse(s, x) Then
			Return New TermiteDecimal(x)
		Else
			Return TermiteDecimal.Null
		End If
	End Operator

	''' <summary>
	''' Adds two TermiteDecimal values.
	''' </summary>
	''' <param name="x">The first number to add.</param>
	''' <param name="y">The second number to add.</param>
	''' <returns>The sum of the TermiteDecimal values.</returns>
	''' <remarks>If either x or y are Null, the returned value is the not-Null to add.
	''' If both are Null, the returned value is Null.</remarks>
	Public Shared Operator +(ByVal x As TermiteDecimal, ByVal y As TermiteDecimal) As TermiteDecimal
		' Null is treated as absent rather than propagated, so Null + 5 is 5. A Decimal overflow
		' throws OverflowException.
		If x.IsNull Then Return y
		If y.IsNull Then Return x
		Return Decimal.Add(x.Value, y.Value)
	End Operator

	''' <summary>
	''' Negates or subtracts two TermiteDecimal values.
	''' </summary>
	''' <param name="x">The first number.</param>
	''' <param name="y">The number to subtract.</param>
	''' <returns>The difference between the TermiteDecimal values.</returns>
	''' <remarks>If x is Null, the returned value is the negation of y.
	''' If y is Null, the returned value is x. If both are Null, a Null is returned.</remarks>
	Public Shared Operator -(ByVal x As TermiteDecimal, ByVal y As TermiteDecimal) As TermiteDecimal
		' Null - 5 is -5, and 5 - Null is 5. The Decimal result widens back to TermiteDecimal.
		If x.IsNull Then Return If(y.IsNull, TermiteDecimal.Null, CType(Decimal.Negate(y.Value), TermiteDecimal))
		If y.IsNull Then Return x
		Return Decimal.Subtract(x.Value, y.Value)
	End Operator

	''' <summary>
	''' Multiplies two TermiteDecimal values.
	''' </summary>
	''' <param name="x">The first number to multiply.</param>
	''' <param name="y">The second number to multiply.</param>
	''' <returns>The product of the TermiteDecimal values.</returns>
	''' <remarks>If either x or y are Null, the returned value is Null.</remarks>
	Public Shared Operator *(ByVal x As TermiteDecimal, ByVal y As TermiteDecimal) As TermiteDecimal
		' Unlike + and -, a Null operand makes the result Null: Null * 5 is Null while Null + 5 is
		' 5.
		If Not x.HasValue OrElse Not y.HasValue Then Return TermiteDecimal.Null
		Return Decimal.Multiply(x.mValue.Value, y.mValue.Value)
	End Operator

	''' <summary>
	''' Divides two TermiteDecimal values.
	''' </summary>
	''' <param name="x">The TermiteDecimal to be divided (dividend).</param>
	''' <param name="y">The TermiteDecimal with which to divide (divisor).</param>
	''' <returns>The quotient of the TermiteDecimal values.</returns>
	''' <remarks>If either x or y are Null, the returned value is Null.</remarks>
	Public Shared Operator /(ByVal x As TermiteDecimal, ByVal y As TermiteDecimal) As TermiteDecimal
		If Not x.HasValue OrElse Not y.HasValue Then Return TermiteDecimal.Null
		' A zero divisor makes Decimal.Divide throw DivideByZeroException.
		Return Decimal.Divide(x.mValue.Value, y.mValue.Value)
	End Operator

	''' <summary>
	''' Concatenates a String and a TermiteDecimal and returns the result.
	''' </summary>
	''' <param name="s">The String to which to concatenate x.</param>
	''' <param name="x">The TermiteDecimal to concatenate at the end of s.</param>
	''' <returns>A String representing the concatenated value of s and x.</returns>
	Public Shared Operator &(ByVal s As String, ByVal x As TermiteDecimal) As String
		' A Null value appends nothing, since ToString returns "" for it.
		Return s + x.ToString()
	End Operator

	''' <summary>
	''' Compares if a TermiteDecimal is greater than another.
	''' </summary>
	''' <param name="x">The first number to compare.</param>
	''' <param name="y">The second number to compare.</param>
	''' <returns>True if x.mValue, is greater than y.Value; False otherwise.</returns>
	''' <remarks>If x is Null, False is returned; if only y is Null, True is returned.</remarks>
	Public Shared Operator >(ByVal x As TermiteDecimal, ByVal y As TermiteDecimal) As Boolean
		' Null ranks below every value: Null > 5 is False and 5 > Null is True.
		If x.IsNull Then Return False
		If y.IsNull Then Return True
		Return Decimal.Compare(x.Value, y.Value) > 0
	End Operator

	''' <summary>
	''' Compares if a TermiteDecimal is less than another.
	''' </summary>
	''' <param name="x">The first number to compare.</param>
	''' <param name="y">The second number to compare.</param>
	''' <returns>True if x.mValue, is less than y.Value; False otherwise.</returns>
	''' <remarks>Null is less than any other value.</remarks>
	Public Shared Operator <(ByVal x As TermiteDecimal, ByVal y As TermiteDecimal) As Boolean
		If x.IsNull Then Return Not y.IsNull
		If y.IsNull Then Return False
		Return Decimal.Compare(x.Value, y.Value) < 0
	End Operator

	''' <summary>
	''' Compares if a TermiteDecimal is greater or equal than another.
	''' </summary>
	''' <param name="x">The first number to compare.</param>
	''' <param name="y">The second number to compare.</param>
	''' <returns>True if x.mValue, is greater than or equal to y.Value; False otherwise.</returns>
	''' <remarks>If x is Null, True is returned only if y is Null too; if only y is Null, True is returned.</remarks>
	Public Shared Operator >=(ByVal x As TermiteDecimal, ByVal y As TermiteDecimal) As Boolean
		' Two Nulls count as equal here, so Null >= Null is True.
		If x.IsNull Then Return y.IsNull
		If y.IsNull Then Return True
		Return Decimal.Compare(x.Value, y.Value) >= 0
	End Operator

	''' <summary>
	''' Compares if a TermiteDecimal is less or equal than another.
	''' </summary>
	''' <param name="x">The first number to compare.</param>
	''' <param name="y">The second number to compare.</param>
	''' <returns>True if x.mValue, is less than or equal to y.Value; False otherwise.</returns>
	''' <remarks>If x is Null, True is returned; if only y is Null, False is returned.</remarks>
	Public Shared Operator <=(ByVal x As TermiteDecimal, ByVal y As TermiteDecimal) As Boolean
		' Null <= anything is True, including Null <= Null.
		If x.IsNull Then Return True
		If y.IsNull Then Return False
		Return Decimal.Compare(x.Value, y.Value) <= 0
	End Operator

	''' <summary>
	''' Compares if a TermiteDecimal is equal to another.
	''' </summary>
	''' <param name="x">The first number to compare.</param>
	''' <param name="y">The second number to compare.</param>
	''' <returns>True if x.mValue, is equal to y.Value; False otherwise.</returns>
	''' <remarks>Two Null values are equal.</remarks>
	Public Shared Operator =(ByVal x As TermiteDecimal, ByVal y As TermiteDecimal) As Boolean
		' Two Nulls compare equal, unlike SQL where NULL = NULL is unknown. Decimal.Compare
		' ignores scale, so 5.0 = 5.00.
		If x.IsNull Then Return y.IsNull
		If y.IsNull Then Return False
		Return Decimal.Compare(x.Value, y.Value) = 0
	End Operator

	''' <summary>
	''' Compares if a TermiteDecimal is not equal to another.
	''' </summary>
	''' <param name="x">The first number to compare.</param>
	''' <param name="y">The second number to compare.</param>
	''' <returns>True if x.mValue, is not equal to y.Value; False otherwise.</returns>
	''' <remarks>If x is Null, True is returned if y is not Null; if only y is Null, True is returned.</remarks>
	Public Shared Operator <>(ByVal x As TermiteDecimal, ByVal y As TermiteDecimal) As Boolean
		If x.IsNull Then Return Not y.IsNull
		If y.IsNull Then Return True
		Return Decimal.Compare(x.Value, y.Value) <> 0
	End Operator
#End Region

#Region "Constructor"
	''' <summary>
	''' Create a new TermiteDecimal and initialize it with a Decimal value.
	''' </summary>
	''' <param name="x">The Decimal value.</param>
	Public Sub New(ByVal x As Decimal)
		mValue = x
	End Sub
	''' <summary>
	''' Create a new TermiteDecimal and initialize it with a SqlDecimal value.
	''' </summary>
	''' <param name="x">The SqlDecimal value.</param>
	Public Sub New(ByVal x As SqlDecimal)
		If x.IsNull Then
			mValue = Nothing
		Else
			mValue = x.Value
		End If
	End Sub
	''' <summary>
	''' Create a new TermiteDecimal and initialize it with a Decimal? value.
	''' </summary>
	''' <param name="x">The Decimal? value.</param>
	Public Sub New(ByVal x As Decimal?)
		mValue = x
	End Sub
#End Region

#Region "Properties"
	''' <summary>
	''' The Decimal? value of the TermiteDecimal.
	''' </summary>
	''' <value>A Decimal value.</value>
	Public Property Value() As Decimal
		Get
			' Reading Null does not throw. It reports a CodeError (CGL-0052) with the caller's
			' stack frame and yields 0. The setter always stores a value, so Value can never make
			' an instance Null.
			If Not mValue.HasValue Then
				MessageRaising.RaiseMessage( _
						SeverityLevel.CodeError, "CGL-0052", _
						"TermiteDecimal.Value called for Null.", _
						New StackTrace().GetFrame(1))
				Return 0
			Else
				Return mValue.Value
			End If
		End Get
		Set(ByVal value As Decimal)
			mValue = value
		End Set
	End Property
	''' <summary>
	''' Returns the normal value, or zero, if null. Used to prevent chains of
	''' checking for IsNull(), use it only when the actual null state of a TermiteDecimal
	''' doesn't matter.
	''' </summary>
	Public ReadOnly Property ValueOrZero() As Decimal
		Get
			' Same as Value but silent: Null gives 0 with no message.
			If Not mValue.HasValue Then
				Return 0
			Else
				Return mValue.Value
			End If
		End Get
	End Property

	''' <summary>
	''' A mirror for the framework.
	''' </summary>
	''' <returns>A decimal value, or the appropriate default if null.</returns>
	''' <remarks>This is here for the convenience of someone debugging. Use this.Value instead.</remarks>
	Public Function GetValueOrDefault() As Decimal
		Return mValue.GetValueOrDefault()
	End Function

	''' <summary>
	''' Returns True if this item has a proper value.
	''' </summary>
	''' <value>True if doesn't have a null value.</value>
	Public ReadOnly Property HasValue() As Boolean
		Get
			Return mValue.HasValue
		End Get
	End Property

	''' <summary>
	''' Returns True if this item is null
	''' </summary>
	''' <value>True if doesn't have a proper value.</value>
	Public ReadOnly Property IsNull() As Boolean Implements System.Data.SqlTypes.INullable.IsNull
		Get
			Return Not mValue.HasValue
		End Get
	End Property

	''' <summary>
	''' Return True if the value is null or zero, avoids having to check the value directly for
	''' zero. Occasionally useful.
	''' </summary>
	''' <value>True if doesn't have a proper value, or if its value is zero.</value>
	Public ReadOnly Property IsNullOrZero() As Boolean
		<System.Diagnostics.DebuggerStepThrough()> _
		Get
			Return Not mValue.HasValue OrElse mValue.Value = 0
		End Get
	End Property
#End Region

#Region "Comparison Methods"
	''' <summary>
	''' Test for equality.
	''' </summary>
	''' <param name="obj">The System.Object to test for equality.</param>
	''' <returns>True if obj is equal to this instance, otherwise false.</returns>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		If obj Is Nothing Then Return False

		' Two TermiteDecimal values are matched numerically, so 5.0 equals 5.00 here. Any other
		' type is matched by its text, so a Decimal 5.00 does not equal a TermiteDecimal 5.0,
		' while a Null equals an empty string or DBNull.Value.
		If TypeOf (obj) Is TermiteDecimal Then
			'Si es otra instancia de la misma clase
			Return (Me.CompareToOfT(CType(obj, TermiteDecimal)) = 0)
		Else
			'Si no, usamos el ToString para comparar
			Return (Me.ToString = obj.ToString)
		End If
	End Function
#End Region

#Region "Conversions"
	'	Conversions from other Termite objects directly to SqlString are in those objects Operators Section.
	'	Other object to TermiteDecimal conversions are done in those objects Operator Sections.

	''' <summary>
	''' Returns the value of this TermiteDecimal as the invariant format string of that
	''' value. If null, it returns the null string.
	''' </summary>
	''' <returns>String.Empty for null values.</returns>
	<System.Diagnostics.DebuggerStepThrough()> _
	Public Overrides Function ToString() As String
		If Not mValue.HasValue Then Return ""

		' Decimal.ToString() follows the current culture, so the decimal separator depends on the
		' thread. The scale is kept, so 5.00 prints as "5.00".
		Return mValue.ToString
	End Function

	''' <summary>
	''' Returns the value of this TermiteDecimal according to the format mask in
	''' vbFormatString.  On Null values String.Empty is returned.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	Public Overloads Function ToString(ByVal vbFormatString As String) As String
		If Not mValue.HasValue Then Return ""

		Return mValue.Value.ToString(vbFormatString)
	End Function
	Public Overloads Function ToString(ByVal format As String, ByVal formatProvider As IFormatProvider) As String Implements IFormattable.ToString
		' This overload gives Nothing for Null rather than "". Composite formatting such as
		' String.Format prints Nothing as empty.
		If Not mValue.HasValue Then Return Nothing

		Return mValue.Value.ToString(format, formatProvider)
	End Function
#End Region

#Region "Debugging aids"
	''' <summary>
	'''Debugging property. If value is null the returned string will be empty
	'''otherwise it invokes the string value. This is used in the Visual Studio
	'''debugger to indicate the state of the value.  It is not accessible from
	'''within the programming language.
	''' </summary>
	''' <value>Empty if null or the string value of the TermiteDecimal object.</value>

	Private ReadOnly Property ToStringForDebugger() As String
		Get
			Return mValue.ToString
		End Get
	End Property
#End Region

#Region "Something I Might Need"

	''' <summary>
	''' A static class method to round a value. I use it to confirm that the
	''' number is rounded to the appropriate resolution before storing it in the database. Things
	''' like Fahrenheit come out of the database but get stored there as Celsius, so we need to
	''' ensure that we've standardized the number before actually doing the conversion or problems
	''' stemming from floating point rounding errors quickly set in.
	''' </summary>
	''' <param name="value">value to round.</param>
	''' <param name="digits">the number of digits.</param>
	''' <returns>Rounded object</returns>
	''' <remarks>This method cannot change the null state of the value, so if it is null to begin with,
	''' it will return the null value.</remarks>
	Public Shared Shadows Function Round(ByVal value As TermiteDecimal, _
		ByVal digits As Integer) As TermiteDecimal
		' value is a ByVal copy, so setting its Value changes only the returned copy. With
		' AwayFromZero, 2.345 rounds to 2.35 at two digits, where the default banker's rounding
		' would give 2.34.
		If value.IsNull = False Then value.Value = Math.Round(value.Value, digits, MidpointRounding.AwayFromZero)
		Return value
	End Function

	''' <summary>
	''' Instsance comparison to determine if two values are equal to one another. 
	''' </summary>
	''' <param name="v">v the TermiteDecimal object to test against</param>
	''' <param name="digits">round parameter: both values are rounded to this many digits before they are compared; zero compares them exactly.</param>
	''' <returns>True if the same.  False if not the same.</returns>
	''' <remarks>If either object has a NULL then both must be null to be the same.</remarks>
	Public Function IsEqual(ByVal v As TermiteDecimal, ByVal digits As Integer) As Boolean
		' If either side is Null, the result is True only when both are.
		If Me.mValue.HasValue = False OrElse v.mValue.HasValue = False Then
			Return Me.mValue.HasValue = v.mValue.HasValue
		ElseIf digits > 0 AndAlso digits <= 28 Then
			Return Math.Round(Me.mValue.Value, digits, MidpointRounding.AwayFromZero) = Math.Round(v.mValue.Value, digits, MidpointRounding.AwayFromZero)
		Else
			Return Me.mValue.Value = v.mValue.Value
		End If
	End Function

#End Region


#Region "Legacy - IComparable Interface"
	''' <summary>
	''' Make TermiteDecimal comparable.
	''' </summary>
	''' <Param name="obj">the object to compare (normally Integer variant).</Param>
	''' <Remarks>Null sorts lower then all other values.</Remarks>
	Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
		'obj is the input object to compare to
		If obj Is Nothing Then Return 1

		' A Nothing argument, checked above, sorts before this instance. Anything other than a
		' boxed TermiteDecimal is rejected with ArgumentException.
		If Not (TypeOf (obj) Is TermiteDecimal) Then Throw New ArgumentException("Object is not a TermiteDecimal [CGL-0053]")

		Return CompareToOfT(CType(obj, TermiteDecimal))
	End Function
#End Region

#Region "IComparable(Of TermiteDecimal) Interface Method"
	''' <summary>
	'''    Compares this instance with a strongly typed object. 
	''' </summary>
	''' <param name="other">
	'''    The strongly typed object to compare to this instance.
	''' </param>
	''' <returns>  
	'''    A signed integer that indicates the relative values of the two objects,
	'''    as shown in the following table:
	''' Value, Description
	'''  Negative integer,    This instance is less than obj.
	'''  Zero,    This instance is equal to obj.
	'''  Positive integer,    This instance is greater than obj.
	'''  </returns>
	''' <remarks> 
	'''    Null sorts lower than all other values; two Null values are equal.
	'''    </remarks>
	Public Function CompareToOfT(ByVal other As TermiteDecimal) As Integer Implements IComparable(Of TermiteDecimal).CompareTo
		Dim diff As Integer = 0

		' Null sorts first, and two Nulls compare as 0. Decimal.CompareTo ignores scale, so 5.0
		' and 5.00 tie.
		If mValue.HasValue AndAlso other.HasValue Then
			diff = mValue.Value.CompareTo(other.Value)
		ElseIf mValue.HasValue Then
			'This one is not null, the other one is.
			Return 1
		ElseIf other.HasValue Then
			'This one is null, the other one is not.
			Return -1
		End If

		Return diff
	End Function

#End Region

#Region "ICloneable Interface"
	''' <summary>	
	'''    Returns a new copy of this object.
	''' </summary>	
	''' <returns>
	'''    A newly intialized copy that has the same value as the instance it is copying.
	''' </returns>	
	Public Function Clone() As Object Implements ICloneable.Clone
		' A structure copy already duplicates mValue; this returns the same value boxed as Object.
		Return New TermiteDecimal(mValue)
	End Function
#End Region


End Structure
End Namespace
