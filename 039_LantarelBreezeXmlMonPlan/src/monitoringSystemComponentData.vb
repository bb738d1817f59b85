''' <summary>
''' Links one component to a monitoring system for a period, holding the component ID and the begin
''' and end dates and hours as text for XML serialization. BeginDateHour_ and EndDateHour_ turn
''' those strings into DateTime bounds. MonitoringSystemData.HasComponent_ compares a timestamp
''' against those bounds and uses CID_ to match the ID. When a date string is missing or unparsable,
''' either helper returns DateTime.MaxValue. A missing end date therefore means the link has no end,
''' while a missing begin date means the link matches no ordinary timestamp.
''' </summary>
<Serializable(), _
 CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough(), _
 ComponentModel.DesignerCategory("code"), _
 Xml.Serialization.XmlType(AnonymousType:=True), _
 Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class MonitoringSystemComponentData

	Private componentIDField As String
	Private beginDateField As String
	Private beginHourField As String
	Private endDateField As String
	Private endHourField As String

	Public Sub New()
		MyBase.New()
	End Sub

	Public Property ComponentID() As String
		Get
			Return Me.componentIDField
		End Get
		Set(ByVal value As String)
			Me.componentIDField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property BeginDate() As String
		Get
			Return Me.beginDateField
		End Get
		Set(ByVal value As String)
			Me.beginDateField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property BeginHour() As String
		Get
			Return Me.beginHourField
		End Get
		Set(ByVal value As String)
			Me.beginHourField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property EndDate() As String
		Get
			Return Me.endDateField
		End Get
		Set(ByVal value As String)
			Me.endDateField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement(IsNullable:=False)> _
	Public Property EndHour() As String
		Get
			Return Me.endHourField
		End Get
		Set(ByVal value As String)
			Me.endHourField = value
		End Set
	End Property

#Region "Combine fields from XML file to DateTime value"

	''' <summary>
	''' Returns the combined DateTime of the begin date/hour
	''' </summary>
	Public Function BeginDateHour_() As DateTime
		Dim iDh, iBd As DateTime
		Dim iH As Integer = 0

		' DateTime.TryParse uses the current culture; if the hour text is missing or not a number,
		' Integer.TryParse leaves iH at 0, so the result is midnight of the begin date. A begin
		' hour of 7 gives 07:00, and an hour of 25 rolls over to 01:00 on the next day.
		If (DateTime.TryParse(Me.BeginDate, iBd)) Then
			Integer.TryParse(Me.BeginHour, iH)
			iDh = iBd.AddHours(iH)
		Else
			Return DateTime.MaxValue
		End If

		Return iDh
	End Function

	''' <summary>
	''' Returns the combined DateTime of the end date/hour
	''' </summary>
	Public Function EndDateHour_() As DateTime
		Dim iDh, iEd As DateTime
		Dim iH As Integer = 0

		If (DateTime.TryParse(Me.EndDate, iEd)) Then
			Integer.TryParse(Me.EndHour, iH)
			' The extra 59 minutes stretch the bound to the last minute of the end hour: an end
			' hour of 23 gives 23:59, so a timestamp at 23:30 on the end date still falls inside.
			iDh = iEd.AddHours(iH).AddMinutes(59)
		Else
			Return DateTime.MaxValue
		End If

		Return iDh
	End Function
#End Region

#Region "Data validation methods"
	''' <summary>
	''' Returns the ID unchanged; HasComponent_ compares it with String.Compare, which is
	''' case-sensitive.
	''' </summary>
	Public Function CID_() As String
		Return Me.ComponentID
	End Function
#End Region

End Class
