''' <summary>
''' Represents one monitoring system read from XML: its ID, type, designation and fuel codes, an
''' active period stored as date and hour strings, and the lists of component links and fuel flow
''' records that belong to it. BeginDateHour_ and EndDateHour_ turn the period strings into DateTime
''' bounds for the IsSystemActive overloads. HasComponent_ and FindMSFuelFlowData_ apply the same
''' inclusive begin-to-end test to each child entry's own bounds. Classification helpers read
''' SystemTypeCode and FuelCode to decide whether the system measures gas or oil flow or counts as a
''' CEM system. Two formula flags are carried at run time but are never written by XML or binary
''' serialization.
''' </summary>
<Serializable(), _
 CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 DebuggerStepThrough(), _
 ComponentModel.DesignerCategory("code"), _
 Xml.Serialization.XmlType(AnonymousType:=True), _
 Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)> _
Public Class MonitoringSystemData

	Private monitoringSystemIDField As String
	Private systemTypeCodeField As SystemTypeCodeType
	Private systemDesignationCodeField As SystemDesignationCodeType
	Private fuelCodeField As SystemFuelCodeType
	Private beginDateField As String
	Private beginHourField As String
	Private endDateField As String
	Private endHourField As String
	Private monitoringSystemComponentDataField As List(Of MonitoringSystemComponentData)
	Private monitoringSystemFuelFlowDataField As List(Of MonitoringSystemFuelFlowData)

#Region "CONTROL FLAGS"
	''' <summary>
	''' Run-time-only switches: NonSerialized keeps them out of binary serialization and XmlIgnore
	''' keeps them out of XML, so a freshly deserialized system has both set to False until a caller
	''' assigns them.
	''' </summary>
	<NonSerialized()> <Xml.Serialization.XmlIgnore()> Private mUseFormulaD4 As Boolean
	<NonSerialized()> <Xml.Serialization.XmlIgnore()> Private mUseFormulaD5 As Boolean
#End Region

	Public Sub New()
		MyBase.New()
		' The lists start empty rather than Nothing; the setters can still store Nothing, and
		' FindMSFuelFlowData_ checks for that before it loops.
		Me.monitoringSystemComponentDataField = New List(Of MonitoringSystemComponentData)()
		Me.monitoringSystemFuelFlowDataField = New List(Of MonitoringSystemFuelFlowData)()
	End Sub

	Public Property MonitoringSystemID() As String
		Get
			Return Me.monitoringSystemIDField
		End Get
		Set(ByVal value As String)
			Me.monitoringSystemIDField = value
		End Set
	End Property

	Public Property SystemTypeCode() As SystemTypeCodeType
		Get
			Return Me.systemTypeCodeField
		End Get
		Set(ByVal value As SystemTypeCodeType)
			Me.systemTypeCodeField = value
		End Set
	End Property

	Public Property SystemDesignationCode() As SystemDesignationCodeType
		Get
			Return Me.systemDesignationCodeField
		End Get
		Set(ByVal value As SystemDesignationCodeType)
			Me.systemDesignationCodeField = value
		End Set
	End Property

	Public Property FuelCode() As SystemFuelCodeType
		Get
			Return Me.fuelCodeField
		End Get
		Set(ByVal value As SystemFuelCodeType)
			Me.fuelCodeField = value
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

	''' <summary>
	''' XmlElement on a list property writes each item as a repeated sibling element directly inside
	''' the system element, with no wrapper element around the list.
	''' </summary>
	<Xml.Serialization.XmlElement("MonitoringSystemComponentData")> _
	Public Property MonitoringSystemComponentData() As List(Of MonitoringSystemComponentData)
		Get
			Return Me.monitoringSystemComponentDataField
		End Get
		Set(ByVal value As List(Of MonitoringSystemComponentData))
			Me.monitoringSystemComponentDataField = value
		End Set
	End Property

	<Xml.Serialization.XmlElement("MonitoringSystemFuelFlowData")> _
	Public Property MonitoringSystemFuelFlowData() As List(Of MonitoringSystemFuelFlowData)
		Get
			Return Me.monitoringSystemFuelFlowDataField
		End Get
		Set(ByVal value As List(Of MonitoringSystemFuelFlowData))
			Me.monitoringSystemFuelFlowDataField = value
		End Set
	End Property

#Region "flag properties"
	''' <summary>
	''' When set, use formula D-4 when calculating mass emissions.
	''' </summary>
	''' <value>A Boolean</value>
	''' <returns>True or false</returns>
	<Xml.Serialization.XmlIgnore()> _
	Public Property UseFormulaD4_() As Boolean
		Get
			Return mUseFormulaD4
		End Get
		Set(ByVal value As Boolean)
			mUseFormulaD4 = value
		End Set
	End Property

	''' <summary>
	''' Behaves like UseFormulaD4_, kept only in memory; nothing in this class reads either flag.
	''' </summary>
	<Xml.Serialization.XmlIgnore()> _
	Public Property UseFormulaD5_() As Boolean
		Get
			Return mUseFormulaD5
		End Get
		Set(ByVal value As Boolean)
			mUseFormulaD5 = value
		End Set
	End Property

#End Region


#Region "Combine fields from XML file to DateTime value"

	''' <summary>
	''' Returns the combined DateTime of the begin date/hour
	''' </summary>
	Public Function BeginDateHour_() As DateTime
		Dim iDh, iBd As DateTime
		Dim iH As Integer = 0

		' Parses the same way as in MonitoringSystemComponentData: a failed date yields MaxValue
		' and a failed hour counts as 0, so a system with no begin date is treated as starting at
		' the latest possible instant.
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
			' The 59 minutes cover the whole end hour: an end hour of 15 gives 15:59 on the end
			' date.
			iDh = iEd.AddHours(iH).AddMinutes(59)
		Else
			Return DateTime.MaxValue
		End If

		Return iDh
	End Function
#End Region

#Region "Data validation methods"
	Public Function MID_() As String
		Return Me.MonitoringSystemID
	End Function

	''' <summary>
	''' Returns true if this system measures gas flow
	''' </summary>
	''' <returns>True or false</returns>
	Public Function IsGasFlowSystem_() As Boolean
		Return (SystemTypeCode = SystemTypeCodeType.GAS)
	End Function

	Public Function IsOilFlowSystem_() As Boolean
		' Both OILM and OILV count as oil flow systems, while GAS is reported only by
		' IsGasFlowSystem_.
		Return (SystemTypeCode = SystemTypeCodeType.OILM OrElse SystemTypeCode = SystemTypeCodeType.OILV)
	End Function

	''' <summary>
	''' Determines fuel code
	''' </summary>
	Public Function FuelCode_() As String
		' NFS returns an explicit literal; every other code returns its enum member name from
		' ToString.
		If (Me.FuelCode = SystemFuelCodeType.NFS) Then
			Return "NFS"
		Else
			Return (Me.FuelCode.ToString)
		End If
	End Function

	''' <summary>
	''' Determines if this is a system component or a CEM system
	''' </summary>
	Public Function IsCEMSystem_() As Boolean
		Select Case Me.SystemTypeCode
			' The eight listed types count as CEM systems; any other type, including GAS, OILM and
			' OILV, falls to Case Else and returns False.
			Case SystemTypeCodeType.CO2, SystemTypeCodeType.NOX, SystemTypeCodeType.NOXC, SystemTypeCodeType.SO2, SystemTypeCodeType.NA, SystemTypeCodeType.O2, SystemTypeCodeType.H2O, SystemTypeCodeType.FLOW
				Return True
			Case Else
				Return False
		End Select
	End Function

	''' <summary>
	''' Returns the MonitoringFuelFlowData for the specified timestamp.
	''' </summary>
	''' <param name="tstamp">DateTime</param>
	''' <returns>MonitoringSystemFuelFlowData object</returns>
	Public Function FindMSFuelFlowData_(ByVal tstamp As DateTime) As MonitoringSystemFuelFlowData
		' A Nothing or empty list skips the loop and goes straight to the Nothing result.
		If (Me.MonitoringSystemFuelFlowData IsNot Nothing AndAlso Me.MonitoringSystemFuelFlowData.Count > 0) Then
			For Each msfd As MonitoringSystemFuelFlowData In Me.MonitoringSystemFuelFlowData
				' Both bounds are inclusive, and the first entry in list order that contains
				' tstamp is returned, so when entries overlap the earlier one in the list wins.
				If (DateTime.Compare(tstamp, msfd.BeginDateHour_) >= 0 AndAlso DateTime.Compare(tstamp, msfd.EndDateHour_) <= 0) Then
					Return msfd
				End If
			Next
		End If
		' Nothing means no fuel flow record covers tstamp, and callers must test for it before
		' using the result.
		Return Nothing
	End Function

	''' <summary>
	''' Returns true if the monitoring system on the given date has this component
	''' </summary>
	''' <param name="componentID">Component identifier</param>
	''' <param name="tstamp">DateTime</param>
	Public Function HasComponent_(ByVal componentID As String, ByVal tstamp As DateTime) As Boolean

		For Each msc As MonitoringSystemComponentData In Me.MonitoringSystemComponentData
			' A link matches only when the IDs are equal and tstamp lies within the link's
			' inclusive bounds; a link with no end date has a MaxValue end and stays open.
			If (String.Compare(msc.CID_, componentID) = 0 AndAlso _
				 DateTime.Compare(msc.BeginDateHour_, tstamp) <= 0 AndAlso _
				 DateTime.Compare(msc.EndDateHour_, tstamp) >= 0) Then
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Returns true if the monitoring system is active on the given date.
	''' </summary>
	''' <param name="tstamp">Time stamp</param>
	''' <returns>True or false</returns>
	Public Function IsSystemActive(ByVal tstamp As DateTime) As Boolean
		' A missing or unparsable end date makes EndDateHour_ return MaxValue, so the system
		' counts as active from its begin onward. For example, with a begin hour of 6 on day D and
		' no end, a timestamp at 05:00 on D is inactive and one at 06:00 on D is active.
		Return (DateTime.Compare(tstamp, Me.BeginDateHour_) >= 0 AndAlso (DateTime.Compare(EndDateHour_, DateTime.MaxValue) = 0 OrElse DateTime.Compare(tstamp, Me.EndDateHour_) <= 0))
	End Function

	''' <summary>
	''' Returns true if the monitoring system is active for the given period.
	''' </summary>
	''' <param name="startTstamp">Start time stamp</param>
	''' <param name="endTstamp">End time stamp</param>
	''' <returns>True or false</returns>
	Public Function IsSystemActive(ByVal startTstamp As DateTime, ByVal endTstamp As DateTime) As Boolean
		' When startTstamp is not after endTstamp, the first clause reduces to endTstamp >= begin
		' and the second to startTstamp <= end, which is an overlap test. Example: for a system
		' ending at 23:59 on day 10 and a query from day 8 to day 20, both clauses hold, so the
		' result is True even though the query runs past the system's end.
		Return ((DateTime.Compare(startTstamp, Me.BeginDateHour_) >= 0 OrElse DateTime.Compare(endTstamp, Me.BeginDateHour_) >= 0) AndAlso _
						(DateTime.Compare(EndDateHour_, DateTime.MaxValue) = 0 OrElse (DateTime.Compare(startTstamp, EndDateHour_) <= 0 OrElse DateTime.Compare(endTstamp, EndDateHour_) <= 0)))
	End Function

#End Region


End Class
