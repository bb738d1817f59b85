Imports System.Xml
Imports Lantarel.C6.Messages

Public Class ConfigIO6Device


#Region "      Properties"
  '-----------------------------------------------------------
  '--- Individual column names should be kept in the
  ' same order as they appear in the table (use alphabetical order)
  '-----------------------------------------------------------

  Public Property RecordGUID As Guid?

  '-----------------------------------------------------------
  Protected mSiteID As String
  ''' <summary>
  ''' The property is read-only from outside; it is set only through SetSiteID, which both
  ''' constructors call.
  ''' </summary>
  ReadOnly Property SiteID As String
    <DebuggerStepThrough()> get
      Return mSiteID
    end get
  End Property

  <DebuggerStepThrough()> _
  Protected Friend Sub SetSiteID(s As String)
    ' A non-empty value is trimmed, so " D1 " becomes "D1"; Nothing and "" are stored as given.
    If Not String.IsNullOrEmpty(s) Then s = s.Trim()
    mSiteID = s
  End Sub

  '-----------------------------------------------------------
  Public Property DeviceID As Integer
  Public Property DeviceName As String
  Public Property DriverName As String
  Public Property PLCType As String
  Public Property Connection As String
  Public Property WatchdogTimeout As Integer
  Public Property Failover As String
#End Region

  '-----------------------------------------------------------
  <DebuggerStepThrough()> _
  Public Sub New(siteID As String)
    SetSiteID(siteID)
  End Sub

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

    ' Every parsed property is reset before reading, so values from an earlier call cannot
    ' survive. DeviceID and WatchdogTimeout are Integers and become 0, and the string properties
    ' become Nothing. RecordGUID and SiteID are untouched.
    DeviceID = Nothing
    DeviceName = Nothing
    PLCType = Nothing
    DriverName = Nothing
    Connection = Nothing
    WatchdogTimeout = Nothing
    Failover = Nothing

    Try
      Dim xmlReader = ZZXmlMethods.GetXmlReader(xvalueXmlString)
      ' A Nothing reader returns False with no message raised.
      If (xmlReader Is Nothing) Then Return False

      While xmlReader.Read()
        Select Case xmlReader.NodeType
          Case XmlNodeType.Element
            ' Element names match regardless of case, because both sides are upper-cased with the
            ' invariant culture.
            Select Case xmlReader.Name.ToUpperInvariant()
              Case "DeviceID".ToUpperInvariant() : DeviceID = ZZStringConversion.ConvertStringToInteger(xmlReader.ReadString(), defaultValue:=0).GetValueOrDefault()
              Case "DeviceName".ToUpperInvariant() : DeviceName = xmlReader.ReadString()
              Case "DriverName".ToUpperInvariant() : DriverName = xmlReader.ReadString()
              Case "PLCType".ToUpperInvariant() : PLCType = xmlReader.ReadString()
              Case "Connection".ToUpperInvariant() : Connection = xmlReader.ReadString()
              ' Both Integer properties use GetValueOrDefault, so a Nothing conversion result
              ' lands as 0 rather than failing the assignment.
              Case "WatchdogTimeout".ToUpperInvariant() : WatchdogTimeout = ZZStringConversion.ConvertStringToInteger(xmlReader.ReadString(), defaultValue:=0).GetValueOrDefault()
              Case "Failover".ToUpperInvariant() : Failover = xmlReader.ReadString()
              Case Else
                ' Unlisted element names only raise a NotExpected message that quotes the start of
                ' the XML, and the loop continues.
                MessageRaising.RaiseMessage(SeverityLevel.NotExpected, "C6DBIL-0061", String.Format("Unknown node '{0}' while parsing '{1}' XML; {2}", xmlReader.Name, "C6IODEVICE", ZZStringMethods.ExtractFirstFewCharsFromStringAndAddEllipsis(xvalueXmlString, clngXmlCharsToShowInMsg)))
            End Select
          Case Else
            ' -- ignore
        End Select
      End While
      ' True is returned once every node has been read, whether or not unknown elements were
      ' reported.
      Return True
    Catch ex As Exception
      ' there was an error
      MessageRaising.RaiseMessage(SeverityLevel.Impact, "C6DBIL-0062", String.Format("Error reading {0} XML; {1}", "C6IODEVICE", ZZStringMethods.ExtractFirstFewCharsFromStringAndAddEllipsis(xvalueXmlString, clngXmlCharsToShowInMsg)), ex)
      ' Any exception gives False after an Impact-level message; properties set before the
      ' exception keep their parsed values.
      Return False
    End Try

  End Function
#End Region


End Class ' ConfigIO6Device
