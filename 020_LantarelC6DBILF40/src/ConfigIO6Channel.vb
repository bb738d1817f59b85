Imports System.Xml
Imports Lantarel.C6.Messages

Public Class ConfigIO6Channel

#Region "      Properties"
  '-----------------------------------------------------------
  '--- Individual column names should be kept in the
  ' same order as they appear in the table (use alphabetical order)
  '-----------------------------------------------------------

  Public Property RecordGUID As Guid?

  '-----------------------------------------------------------
  Protected mSiteID As String
  ''' <summary>
  ''' The property is read-only from outside; its value changes only through SetSiteID, which both
  ''' constructors call and which subclasses or code in the same assembly can also call.
  ''' </summary>
  ReadOnly Property SiteID As String
    <DebuggerStepThrough()> get
      Return mSiteID
    end get
  End Property

  <DebuggerStepThrough()> _
  Protected Friend Sub SetSiteID(s As String)
    ' A non-empty value is trimmed, so " S1 " is stored as "S1"; Nothing and "" skip the trim and
    ' are stored unchanged, so Trim is never called on Nothing.
    If Not String.IsNullOrEmpty(s) Then s = s.Trim()
    mSiteID = s
  End Sub

  '-----------------------------------------------------------
  Public Property ChannelID As Integer
  Public Property ChannelName As String
  Public Property DeviceID As Integer
  Public Property HWAddress As String
  Public Property HWQty As Integer?
  Public Property HWBit As Integer?
  Public Property HWDataType As String
  Public Property DASDataType As String
  Public Property RefreshRate As Integer?
  Public Property HWRead As Boolean?
  Public Property HWWrite As Boolean?
  Public Property Attributes As String
  Public Property UnitID As Integer?
  Public Property GroupNumber As String
  Public Property ScalingHWMin As Decimal?
  Public Property ScalingHWMax As Decimal?
  Public Property ScalingDASMin As Decimal?
  Public Property ScalingDASMax As Decimal?

#End Region

  '-----------------------------------------------------------
  <DebuggerStepThrough()> _
  Public Sub New(siteID As String)
    SetSiteID(siteID)

  End Sub

  ''' <summary>
  ''' This constructor sets both RecordGUID and SiteID from its arguments, while the one-argument
  ''' constructor leaves RecordGUID as Nothing.
  ''' </summary>
  <DebuggerStepThrough()> _
  Public Sub New(siteID As String, recordGUID As Guid?)
    Me.RecordGUID = recordGUID
    SetSiteID(siteID)

  End Sub

#Region " ----- S t a n d a r d -----   Support"
  '-----------------------------------------------------------
  ' --- Instance setup
  '-----------------------------------------------------------
  Protected Friend Function SetupInstanceUsingXValue(xvalueXmlString As String) As Boolean

    ' Every parsed property is cleared first, so an element missing from this XML cannot keep a
    ' value from an earlier call. ChannelID and DeviceID are plain Integers and become 0, and the
    ' others become Nothing. RecordGUID and SiteID are left unchanged.
    ChannelID = Nothing
    ChannelName = Nothing
    DeviceID = Nothing
    HWAddress = Nothing
    HWQty = Nothing
    HWBit = Nothing
    HWDataType = Nothing
    DASDataType = Nothing
    RefreshRate = Nothing
    HWRead = Nothing
    HWWrite = Nothing
    Attributes = Nothing
    UnitID = Nothing
    GroupNumber = Nothing
    ScalingHWMin = Nothing
    ScalingHWMax = Nothing
    ScalingDASMin = Nothing
    ScalingDASMax = Nothing

    Try
      Dim xmlReader = ZZXmlMethods.GetXmlReader(xvalueXmlString)
      ' A Nothing reader gives False without raising any message, unlike the exception path below.
      If (xmlReader Is Nothing) Then Return False

      While xmlReader.Read()
        Select Case xmlReader.NodeType
          Case XmlNodeType.Element
            ' Both sides are compared in upper case, so "channelid", "CHANNELID" and "ChannelID"
            ' all match the same case.
            Select Case xmlReader.Name.ToUpperInvariant()
              ' GetValueOrDefault turns a Nothing conversion result into 0, so the non-nullable
              ' property always gets a number. ReadString also moves the reader past the element's
              ' text, so the next Read continues after this element.
              Case "ChannelID".ToUpperInvariant() : ChannelID = ZZStringConversion.ConvertStringToInteger(xmlReader.ReadString(), defaultValue:=0).GetValueOrDefault()
              Case "ChannelName".ToUpperInvariant() : ChannelName = xmlReader.ReadString()
              Case "DeviceID".ToUpperInvariant() : DeviceID = ZZStringConversion.ConvertStringToInteger(xmlReader.ReadString(), defaultValue:=0).GetValueOrDefault()
              Case "HWAddress".ToUpperInvariant() : HWAddress = xmlReader.ReadString()
              ' The nullable properties pass Nothing as the default instead of 0 and assign the
              ' Integer? result directly, without GetValueOrDefault.
              Case "HWQty".ToUpperInvariant() : HWQty = ZZStringConversion.ConvertStringToInteger(xmlReader.ReadString(), defaultValue:=Nothing)
              Case "HWBit".ToUpperInvariant() : HWBit = ZZStringConversion.ConvertStringToInteger(xmlReader.ReadString(), defaultValue:=Nothing)
              Case "HWDataType".ToUpperInvariant() : HWDataType = xmlReader.ReadString()
              Case "DASDataType".ToUpperInvariant() : DASDataType = xmlReader.ReadString()
              Case "RefreshRate".ToUpperInvariant() : RefreshRate = ZZStringConversion.ConvertStringToInteger(xmlReader.ReadString(), defaultValue:=Nothing)
              Case "HWRead".ToUpperInvariant() : HWRead = ZZStringConversion.ConvertStringToBoolean(xmlReader.ReadString(), defaultValue:=Nothing)
              Case "HWWrite".ToUpperInvariant() : HWWrite = ZZStringConversion.ConvertStringToBoolean(xmlReader.ReadString(), defaultValue:=Nothing)
              Case "Attributes".ToUpperInvariant() : Attributes = xmlReader.ReadString()
              Case "UnitID".ToUpperInvariant() : UnitID = ZZStringConversion.ConvertStringToInteger(xmlReader.ReadString(), defaultValue:=Nothing)
              Case "GroupNumber".ToUpperInvariant() : GroupNumber = xmlReader.ReadString()
              ' The four scaling bounds are read the same way but as nullable Decimals, and each
              ' is set on its own from its own element.
              Case "ScalingHWMin".ToUpperInvariant() : ScalingHWMin = ZZStringConversion.ConvertStringToDecimal(xmlReader.ReadString(), defaultValue:=Nothing)
              Case "ScalingHWMax".ToUpperInvariant() : ScalingHWMax = ZZStringConversion.ConvertStringToDecimal(xmlReader.ReadString(), defaultValue:=Nothing)
              Case "ScalingDASMin".ToUpperInvariant() : ScalingDASMin = ZZStringConversion.ConvertStringToDecimal(xmlReader.ReadString(), defaultValue:=Nothing)
              Case "ScalingDASMax".ToUpperInvariant() : ScalingDASMax = ZZStringConversion.ConvertStringToDecimal(xmlReader.ReadString(), defaultValue:=Nothing)
              Case Else
                ' Any element name not listed above only raises a NotExpected message that quotes
                ' the first clngXmlCharsToShowInMsg characters of the XML. Parsing then carries on
                ' with the next node.
                MessageRaising.RaiseMessage(SeverityLevel.NotExpected, "C6DBIL-0062", String.Format("Unknown node '{0}' while parsing '{1}' XML; {2}", xmlReader.Name, "C6IOCHANNEL", ZZStringMethods.ExtractFirstFewCharsFromStringAndAddEllipsis(xvalueXmlString, clngXmlCharsToShowInMsg)))
            End Select
          ' Text, whitespace, end tags and other non-element nodes are skipped here, because
          ' element text is already consumed by ReadString in the cases above.
          Case Else
            ' -- ignore
        End Select
      End While
      ' True is returned once the reader runs out of nodes, even if unknown elements were reported
      ' along the way.
      Return True
    Catch ex As Exception
      ' there was an error
      MessageRaising.RaiseMessage(SeverityLevel.Impact, "C6DBIL-0063", String.Format("Error reading {0} XML; {1}", "C6IOCHANNEL", ZZStringMethods.ExtractFirstFewCharsFromStringAndAddEllipsis(xvalueXmlString, clngXmlCharsToShowInMsg)), ex)
      ' Any exception from reading or converting is reported at Impact severity with the exception
      ' attached, and the call gives False. Properties assigned before the failure keep their
      ' newly parsed values.
      Return False
    End Try

  End Function
#End Region


End Class ' ConfigIO6Channel
