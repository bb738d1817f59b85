''' <summary>
''' Holds one numeric value and quality code for one time stamp; the start date is fixed at
''' construction and cannot change.
''' </summary>
Public Class DataPointNumeric
	Implements IDataPointBasic

	Private ReadOnly mStartDate As Date

	Public Sub New(ByVal startDate As Date)
		mStartDate = startDate
	End Sub

	Public ReadOnly Property StartDate() As Date Implements IDataPointBasic.StartDate
		Get
			Return mStartDate
		End Get
	End Property

	Public Property NValue() As Nullable(Of Decimal) Implements IDataPointBasic.NValue

	Public Property MC() As Nullable(Of MCEnum) Implements IDataPointBasic.MC

#Region "IDataPointSetable stuff"
	''' <summary>
	''' Reachable only through IDataPointBasic; getters return False or Nothing, and setters assert
	''' in debug builds and otherwise ignore the value.
	''' </summary>
	Private Property IsLocked() As Boolean Implements IDataPointBasic.IsLocked	'no value for C5-DI.
		Get
			Return False
		End Get
		Set(ByVal Value As Boolean)
			Debug.Assert(False)
		End Set
	End Property

	Private Property OccData() As String Implements IDataPointBasic.OccData	'listing in C4, No value for C5-DI.
		Get
			Return Nothing	'There is no OccData in a C4 channel.
		End Get
		Set(ByVal Value As String)
			Debug.Assert(False)
		End Set
	End Property

	Private Property XValue() As String Implements IDataPointBasic.XValue	'The number of the enum set in C4, No value for C5-DI.
		Get
			Return Nothing	'There is no XValue in a C4 channel.
		End Get
		Set(ByVal Value As String)
			Debug.Assert(False)
		End Set
	End Property
#End Region

End Class
