Imports System.Data.SqlTypes

Namespace Lantarel.Common.General
''' <summary>
''' The same nullable Decimal as TermiteDecimal, plus a monitor code mMC that travels with the
''' value. The debugger display shows both.
''' </summary>
<DebuggerDisplay("Value = {ToStringForDebugger}")> _
Public Structure TermiteDecimalMC
	Implements INullable, IComparable, IComparable(Of TermiteDecimalMC), IFormattable, ICloneable, IMonitorCode

#Region "Private data"
	Private mValue As Decimal? 'Underlying value
	''' <summary>
	''' Conversions and constructors that take no explicit code set MC_Normal.
	''' </summary>
	Private mMC As MCFunctions.MCEnum
#End Region

#Region "Public constants"
	Public Shared ReadOnly Null As TermiteDecimal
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
	Public Shared Widening Operator CType(ByVal x As SqlDecimal) As TermiteDecimalMC
		Return New TermiteDecimalMC(x)
	End Operator
	Public Shared Widening Operator CType(ByVal x As TermiteDecimal) As TermiteDecimalMC
		' The incoming value keeps its Null state and is tagged MC_Normal.
		Return New TermiteDecimalMC(x)
	End Operator

	''' <summary>
	''' Converts a TermiteDecimal to a SqlDecimal.
	''' </summary>
	''' <param name="x">The TermiteDecimal to be converted.</param>
	''' <returns>A new SqlDecimal.</returns>
	''' <remarks>If x is TermiteDecimal.Null, a SqlDecimal.Null is returned.</remarks>
	Public Shared Narrowing Operator CType(ByVal x As TermiteDecimalMC) As SqlDecimal
		' Declared narrowing because the monitor code is dropped and only the value is carried
		' over.
		If x.IsNull Then Return SqlDecimal.Null Else Return New SqlDecimal(x.Value)
	End Operator
	Public Shared Narrowing Operator CType(ByVal x As TermiteDecimalMC) As TermiteDecimal
		If x.IsNull Then Return TermiteDecimal.Null Else Return New TermiteDecimal(x.Value)
	End Operator

	''' <summary>
	''' Converts a Decimal to a TermiteDecimal.
	''' </summary>
	''' <param name="x">The Decimal to be converted.</param>
	''' <returns>A new TermiteDecimal.</returns>
	Public Shared Widening Operator CType(ByVal x As Decimal) As TermiteDecimalMC
		Return New TermiteDecimalMC(x)
	End Operator

	''' <summary>
	''' Converts a TermiteDecimal to a Decimal.
	''' </summary>
	''' <param name="x">The TermiteDecimal to be converted.</param>
	''' <returns>a Decimal containing the value of the TermiteDecimal object.</returns>
	''' <remarks>If x.IsNull is True, a SqlNullValueException exception is raised.</remarks>
	Public Shared Narrowing Operator CType(ByVal x As TermiteDecimalMC) As Decimal
		If x.IsNull Then Throw New SqlNullValueException("Data is Null. This method or property cannot be called on Null values. [CGL-0054]")
		Return x.Value
	End Operator

	''' <summary>
	''' Converts a Decimal? to a TermiteDecimal.
	''' </summary>
	''' <param name="x">The Decimal? to be converted.</param>
	''' <returns>A new TermiteDecimal.</returns>
	Public Shared Widening Operator CType(ByVal x As Decimal?) As TermiteDecimalMC
		Return New TermiteDecimalMC(x)
	End Operator

	''' <summary>
	''' Converts a TermiteDecimal to a Decimal?.
	''' </summary>
	''' <param name="x">The TermiteDecimal to be converted.</param>
	''' <returns>a Decimal? containing the value of the TermiteDecimal object.</returns>
	''' <remarks>If x.IsNull is True the returned value will be Nothing.</remarks>
	Public Shared Narrowing Operator CType(ByVal x As TermiteDecimalMC) As Decimal?
		' Narrowing here, unlike the matching TermiteDecimal conversion, as the monitor code does
		' not survive.
		If x.IsNull Then Return Nothing Else Return New Decimal?(x.Value)
	End Operator

	''' <summary>
	''' Converts a String to a TermiteDecimal.
	''' </summary>
	''' <param name="s">The String to be converted.</param>
	''' <returns>A new TermiteDecimal.</returns>
	''' <remarks>If s cannot be converted to a Decimal, the returned value is Null.</remarks>
	Public Shared Narrowing Operator CType(ByVal s As String) As TermiteDecimalMC
		Dim x As Decimal
		' Parses the same way as TermiteDecimal: current culture, and Nothing or unparseable text
		' gives Null.
		If s IsNot Nothing AndAlso Decimal.TryParse(s, x) Then
			Return New TermiteDecimalMC(x)
		Else
			' The Null constant is a TermiteDecimal, so returning it goes through the widening
			' conversion above. The result is Null tagged MC_Normal.
			Return TermiteDecimalMC.Null
		End If
	End Operator


#End Region

#Region "Constructor"
	''' <summary>
	''' Create a new TermiteDecimal and initialize it with a Decimal value.
	''' </summary>
	''' <param name="x">The Decimal value.</param>
	Public Sub New(ByVal x As Decimal)
		Me.New(x, MCFunctions.MCEnum.MC_Normal)
	End Sub
	Public Sub New(ByVal x As Decimal, ByVal mc As MCFunctions.MCEnum)
		mValue = x
		mMC = mc
	End Sub

	''' <summary>
	''' Create a new TermiteDecimal and initialize it with a SqlDecimal value.
	''' </summary>
	''' <param name="x">The SqlDecimal value.</param>
	Public Sub New(ByVal x As SqlDecimal)
		Me.New(x, MCFunctions.MCEnum.MC_Normal)
	End Sub
	Public Sub New(ByVal x As SqlDecimal, ByVal mc As MCFunctions.MCEnum)
		If x.IsNull Then
			mValue = Nothing
		Else
			mValue = x.Value
		End If
		mMC = mc
	End Sub

	Public Sub New(ByVal x As TermiteDecimal)
		Me.New(x, MCFunctions.MCEnum.MC_Normal)
	End Sub
	Public Sub New(ByVal x As TermiteDecimal, ByVal mc As MCFunctions.MCEnum)
		' x reaches mValue through TermiteDecimal's widening conversion to Decimal?, so a Null
		' argument stays Null.
		mValue = x
		mMC = mc
	End Sub

	''' <summary>
	''' Create a new TermiteDecimal and initialize it with a Decimal? value.
	''' </summary>
	''' <param name="x">The Decimal? value.</param>
	Public Sub New(ByVal x As Decimal?)
		Me.New(x, MCFunctions.MCEnum.MC_Normal)
	End Sub
	Public Sub New(ByVal x As Decimal?, ByVal mc As MCFunctions.MCEnum)
		' When x is Nothing, mValue is left unset and the instance is Null.
		If x.HasValue Then mValue = x.Value
		mMC = mc
	End Sub

#End Region


#Region "Properties"
	Public Property MC() As MCFunctions.MCEnum Implements IMonitorCode.MC
		Get
			Return mMC
		End Get
		Set(ByVal value As MCFunctions.MCEnum)
			' As this is a structure, setting MC on a copy does not change the value it was copied
			' from.
			mMC = value
		End Set
	End Property
	''' <summary>
	''' The Decimal? value of the TermiteDecimal.
	''' </summary>
	''' <value>A Decimal value.</value>
	Public Property Value() As Decimal
		Get
			' Reading Null reports a CodeError (CGL-0055) with the caller's stack frame and yields
			' 0. The setter keeps the current monitor code.
			If Not mValue.HasValue Then
				MessageRaising.RaiseMessage( _
						SeverityLevel.CodeError, "CGL-0055", _
						"TermiteDecimalMC.Value called for Null.", _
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

		' Between two TermiteDecimalMC values the monitor code counts, so equal values with
		' different codes are not Equal. Any other object, a TermiteDecimal included, is compared
		' by text, which carries only the value.
		If TypeOf (obj) Is TermiteDecimalMC Then
			'Si es otra instancia de la misma clase
			Return (Me.CompareToOfT(CType(obj, TermiteDecimalMC)) = 0)
		Else
			'Si no, usamos el ToString para comparar
			Return (Me.ToString = obj.ToString)
		End If
	End Function
#End Region

#Region "Conversions"
	'	Conversions from other Termite objects directly to SqlString are in the respective object's Operators Section.
	'	Other object to TermiteDecimal conversions are done in those objects Operator Sections.

	''' <summary>
	''' Returns the value of this TermiteDecimal as the invariant format string of that
	''' value. If null, it returns the null string.
	''' </summary>
	''' <returns>String.Empty for null values.</returns>
	<System.Diagnostics.DebuggerStepThrough()> _
	Public Overrides Function ToString() As String
		If Not mValue.HasValue Then Return ""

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
		If Not mValue.HasValue Then Return Nothing

		Return mValue.Value.ToString(format, formatProvider)
	End Function
#End Region

#Region "Debugging aids"
	''' <summary>
	'''Debugging property. Shows the value (empty if null) followed by the
	'''monitor code. This is used in the Visual Studio
	'''debugger to indicate the state of the value.  It is not accessible from
	'''within the programming language.
	''' </summary>
	''' <value>The string value of the TermiteDecimal object and its monitor code.</value>
	Private ReadOnly Property ToStringForDebugger() As String
		Get
			' {1:00} pads the code to two digits, and a Null value shows empty. Value 12.5 with
			' code 3 reads "12.5, MC 03", and Null with code 3 reads ", MC 03".
			Return String.Format("{0}, MC {1:00}", mValue.ToString, CInt(mMC))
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
		ByVal digits As Integer) As TermiteDecimalMC
		If value.IsNull = False Then value.Value = Math.Round(value.Value, digits, MidpointRounding.AwayFromZero)
		' The argument is a TermiteDecimal, so the result is always tagged MC_Normal.
		Return CType(value, TermiteDecimalMC)
	End Function

	''' <summary>
	''' Instsance comparison to determine if two values are equal to one another. 
	''' </summary>
	''' <param name="v">v the TermiteDecimal object to test against</param>
	''' <param name="digits">round parameter: both values are rounded to this many digits before they are compared; zero compares them exactly.</param>
	''' <returns>True if the same.  False if not the same.</returns>
	''' <remarks>If either object has a NULL then both must be null to be the same.</remarks>
	Public Function IsEqual(ByVal v As TermiteDecimalMC, ByVal digits As Integer) As Boolean
		' Unlike Equals and CompareToOfT, this ignores the monitor code.
		If Me.mValue.HasValue = False OrElse v.mValue.HasValue = False Then
			Return Me.mValue.HasValue = v.mValue.HasValue
		ElseIf digits > 0 AndAlso digits <= 28 Then
			Return Math.Round(Me.mValue.Value, digits, MidpointRounding.AwayFromZero) = _
				Math.Round(v.mValue.Value, digits, MidpointRounding.AwayFromZero)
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

		' Only a boxed TermiteDecimalMC is accepted, so a TermiteDecimal gets ArgumentException. A
		' Nothing argument, checked above, sorts before this instance.
		If Not (TypeOf (obj) Is TermiteDecimalMC) Then Throw New ArgumentException("Object is not a TermiteDecimalMC [CGL-0056]")

		Return CompareToOfT(CType(obj, TermiteDecimalMC))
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
	'''    Null sorts lower than all other values. Equal values (or two Nulls) are
	'''    ordered by their monitor code.
	'''    </remarks>
	Public Function CompareToOfT(ByVal other As TermiteDecimalMC) As Integer Implements IComparable(Of TermiteDecimalMC).CompareTo
		Dim diff As Integer = 0

		If mValue.HasValue AndAlso other.HasValue Then
			diff = mValue.Value.CompareTo(other.Value)
		ElseIf mValue.HasValue Then
			'This one is not null, the other one is.
			Return 1
		ElseIf other.HasValue Then
			'This one is null, the other one is not.
			Return -1
		End If

		' Ties, including two Nulls, are broken by the numeric monitor code. A 5 with code 1 sorts
		' before a 5 with code 2, and the two never compare as 0.
		If diff = 0 Then diff = CInt(mMC).CompareTo(CInt(other.MC))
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
		' The copy keeps the monitor code along with the value.
		Return New TermiteDecimalMC(mValue, mMC)
	End Function
#End Region


End Structure
End Namespace
