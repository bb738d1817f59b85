' Runs the I/O server engine: it loads the settings for the selected site, sets up the database
' layer, the log file, the audit, device and channel managers and three repeating clock intervals,
' in an order where later steps depend on earlier ones. One interval polls the Realtime database
' for new C6IOCOMMAND messages, runs each Command element through a dispatcher keyed on its action
' attribute, and writes a state and reply back to the record. A second interval writes channel
' values, the audit status and health items to the Realtime database, and a third restarts the log
' file once a day. Every access to the log file goes through one shared lock object, and
' MessageHandler sends raised messages into that log. Dispose sets the shutdown flag first, so
' later channel dumps skip their database writes, and then writes the final health and CurrentIO
' state.
Imports System.ComponentModel
Imports System.Text
Imports System.Xml

Imports Lantarel.C6.Clock
Imports Lantarel.C6.DBIL
Imports Lantarel.C6.IOS.Engine.IOCore
Imports Lantarel.C6.Messages


Public Class IOSMain
  Inherits IOSMainCore

#Region "Variables"
  ''' <summary>
  ''' Only Dispose sets this flag, and it does so first; PerformChannelDumpCore reads it to skip its
  ''' CurrentIO and CurrentHealth writes once shutdown has begun.
  ''' </summary>
  Private mShutdownStarted As Boolean ' Must be defined before mChannelsManager and mDevicesManager
  ''' <summary>
  ''' Created in NewCore; its Devices map is keyed by integer device ID and is used by the
  ''' simulation, erase-HDR and channel-dump code.
  ''' </summary>
  Private mDevicesManager As IOSDevicesManager
  ''' <summary>
  ''' Created in NewCore; its Channels map is keyed by integer channel ID and gives audit channel
  ''' lists their unit IDs.
  ''' </summary>
  Private mChannelsManager As IOSChannelsManager
  ''' <summary>
  ''' Created in NewCore before the device and channel managers; it supplies the audit-status XML
  ''' written with every channel dump.
  ''' </summary>
  Private mAuditManager As IOSAuditManager
  ''' <summary>
  ''' Created in the constructor but only opened by StartLog; replaced on each daily restart and
  ''' disposed and set to Nothing in Dispose, which is why each writer checks it for Nothing.
  ''' </summary>
  Private mLogFile As ZZLogFile
  ''' <summary>
  ''' Guards every use of mLogFile: StartLog, both WriteToLog overloads and the flush at the end of
  ''' NewCore. Interval handlers can run on other threads, so the lock keeps a restart from
  ''' happening in the middle of a write.
  ''' </summary>
  Private mLogFileLockObject As Object = New Object
  ''' <summary>
  ''' Settings for the selected DAHS, loaded in NewCore. Until it is set, SiteID returns Nothing and
  ''' MessageHandler lets every severity through.
  ''' </summary>
  Private mSelectedDahs As ZZSelectedDahs
  Private mDBIL As DBILMain
  ''' <summary>
  ''' Loaded once from the Config database during NewCore, after SiteID has been set up.
  ''' </summary>
  Private mUnitNames As UnitNamesCollection
#End Region


#Region "Check C6IOCOMMAND In RealTime database"

  ''' <summary>
  ''' Runs each time the fast C6IOCOMMAND interval fires. Records whose X value is empty are skipped
  ''' and keep their state. Each other record is processed in turn, and its resulting state and
  ''' reply XML are then written back to the same record.
  ''' </summary>
  Private Sub CheckIOCommandRecords()
    ' Check the CedarRealtime database for C6IOCOMMAND messages with state=NEW, X value; process each command; and set state=DONE.
    Dim ioCommandRecords As IList(Of IRealtimeMsgRecord)
    Dim ioCommandRecord As IRealtimeMsgRecord
    Dim strResponseState As String = Nothing
    Dim strReplyXml As String = Nothing

    Try
      ' Only records for this site and this message type are requested; the other filter arguments
      ' are left as Nothing.
      ioCommandRecords = mDBIL.CedarDBRealtime.GetNewMessageRecords(SiteID, _
                                                            "C6IOCOMMAND", _
                                                            Nothing, Nothing, Nothing, Nothing)

      ' A Nothing result means there is nothing to process in this pass.
      If ioCommandRecords Is Nothing Then Return

      For Each ioCommandRecord In ioCommandRecords
        If Not String.IsNullOrEmpty(ioCommandRecord.MsgXValue) Then
          strReplyXml = Nothing
          ' Builds the source label used in log messages. For example, a record source "X" with
          ' GUID g gives "X:C6IOCOMMAND:{g}". A record without a GUID passes Guid.Empty, which the
          ' refresh handler treats as having no record to complete.
          ProcessCommandXml(String.Format("{0}:{1}:{2}{3}{4}", ioCommandRecord.RecordSource, _
                    "C6IOCOMMAND", "{", ioCommandRecord.RecordGUID, "}"), _
                    ioCommandRecord.MsgXValue, strResponseState, strReplyXml, ioCommandRecord.RecordGUID.GetValueOrDefault)

          ' Both the State and the Xvalue columns are updated, as the combined flags show. The
          ' state is whatever ProcessCommandXml returned: DONE, INPROCESS, or Nothing when the XML
          ' could not be loaded.
          mDBIL.CedarDBRealtime.UpdateMsgState(ioCommandRecord.SiteID, ioCommandRecord.RecordGUID.GetValueOrDefault, _
                                               strResponseState, strReplyXml, CedarDBRealtime.UpdateMsgStateFields.State Or _
                                               CedarDBRealtime.UpdateMsgStateFields.Xvalue)
        End If
      Next

    Catch ex As Exception
      ' An exception ends the loop, so the records after the failing one are not updated in this
      ' pass.
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0261", _
                                  String.Format("Could not process '{0}' message records in Realtime database.", "C6IOCOMMAND"), ex)
    End Try
  End Sub

  ''' <summary>
  ''' Parses the incoming command XML and processes each individual command in it.
  ''' </summary>
  ''' <param name="sourceOfXml">Identifies the source of the incoming XML (for logging).</param>
  ''' <param name="incomingXml">Well-formed XML with one or more individual IOS command XML fragments.</param>
  Friend Sub ProcessCommandXml(sourceOfXml As String, incomingXml As String, ByRef responseState As String, ByRef replyXml As String, msgRecordGuid As Guid)

    ' Both outputs are cleared first, so every early return leaves the state and the reply as
    ' Nothing.
    replyXml = Nothing
    responseState = Nothing
    If String.IsNullOrEmpty(incomingXml) Then Return

    Try
      ' Load the incoming XML and check it.
      Dim incomingXmlDoc As XmlDocument

      ' A Nothing result is treated as unparsable input: it is logged with the first 50
      ' characters, and the caller receives no state.
      incomingXmlDoc = GetXmlDocumentFromFragment(incomingXml, "root")
      If incomingXmlDoc Is Nothing Then
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0262", _
                        "Can't parse command XML.", ExtractFirstFewCharsFromStringAndAddEllipsis(incomingXml, 50))
        Return
      End If

      ' Assume that all commands are done when the call returns. We will set it to INPROCESS if
      '   any async commands are encountered.
      responseState = "DONE"

      ' If any command is not valid, we won't throw an exception; instead, just report the problem 
      '   in the log and skip the command.
      Dim commands As XmlNodeList
      Dim node As XmlNode

      ' The "//Command" path matches Command elements at any depth in document order, so commands
      ' run one after another in the order they appear.
      commands = incomingXmlDoc.SelectNodes("//Command")
      For Each node In commands
        MessageRaising.RaiseMessage(SeverityLevel.Detailed, "C6IOS-0263", _
                        String.Format("Processing command: {0}", node.OuterXml))

        Dim strAction As String = String.Empty
        ' A missing action attribute leaves the action empty, which falls through to the Case Else
        ' warning.
        Dim attr As XmlAttribute = node.Attributes.ItemOf("action")
        If attr IsNot Nothing Then strAction = attr.Value

        Select Case strAction

          Case "WriteToChannel"
            ProcessCommandXml_WriteToChannel(sourceOfXml, node)

          Case "RefreshAllData"
            ProcessCommandXml_ReadAllData(sourceOfXml, node, msgRecordGuid)
            ' Only this case sets a reply. The reply is an XML comment telling the requester which
            ' CurrentIO record marks completion, and a later RefreshAllData command in the same
            ' message overwrites it.
            replyXml = String.Format("<!--  State=DONE means the refresh has started. Check {0} record in the {1} table to determine when the refresh is complete. -->", _
                                     "IOS6.AllDataRefreshed", "CurrentIO")

          Case "RecreateAllAlarms"
            ProcessCommandXml_RecreateAllAlarms()

          Case "RefreshSelectedChannels"
            ' Once any RefreshSelectedChannels has started a refresh, the state stays INPROCESS for the whole
            ' message, even if later commands are synchronous.
            If ProcessCommandXml_RefreshSelectedChannels(sourceOfXml, node, msgRecordGuid) Then responseState = "INPROCESS"

          ' Both action names go to the same handler; the command's value attribute alone decides
          ' whether simulation is switched on or off.
          Case "SetDeviceSimulationMode", "SetDeviceToRandomMode"
            ProcessCommandXml_SetDeviceSimulationMode(sourceOfXml, node)

          Case "EraseHDRForDevice"
            ProcessCommandXml_EraseHDRForDevice(sourceOfXml, node)

          Case "ReadIOAuditDefinitions"
            ProcessCommandXml_ReadIOAuditDefinitions()

          Case "StartIOAudit"
            ProcessCommandXml_StartIOAudit(sourceOfXml, node)

          Case "StopIOAudit"
            ProcessCommandXml_StopIOAudit(sourceOfXml, node)

          Case "StopAllIOAudits"
            ProcessCommandXml_StopAllIOAudits(sourceOfXml, node)

          ' An unknown action is logged with the start of the whole incoming XML, not just this
          ' node, and processing goes on with the next command.
          Case Else
            MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                                        "C6IOS-0256", "Unexpected XML command data.", _
                                        sourceOfXml, _
                                        ExtractFirstFewCharsFromStringAndAddEllipsis(incomingXml, 50))
        End Select
      Next

    Catch ex As Exception
      ' An exception stops the remaining commands. The response state then stays at whatever had
      ' been set before, normally DONE.
      MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                            "C6IOS-0257", String.Format("Could not process IO command XML. {0}; {1}", _
                                                        sourceOfXml, ExtractFirstFewCharsFromStringAndAddEllipsis(incomingXml, 50)), ex)

    End Try

  End Sub

  ''' <summary>
  ''' Handles a WriteToChannel command using its id, value and priority attributes. Bad IDs are
  ''' logged and the command is skipped.
  ''' </summary>
  Private Sub ProcessCommandXml_WriteToChannel(strSourceOfXml As String, node As XmlNode)
    Try
      Dim strChannelID As String
      Dim intChannelID As Integer
      Dim strChannelValue As String
      Dim strPriority As String
      Dim blnHighPriority As Boolean = False

      ' A missing or empty id is rejected; an uppercase "C" prefix is stripped, so "C12" becomes
      ' channel 12.
      strChannelID = node.GetAttributeAsString("id")
      If String.IsNullOrEmpty(strChannelID) Then
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0258", _
                          "Cannot process command node. Channel ID is empty.", _
                          ExtractFirstFewCharsFromStringAndAddEllipsis(node.OuterXml, 50))
        Return
      ElseIf strChannelID.StartsWith("C") Then
        strChannelID = strChannelID.Substring(1)
      End If

      ' After the prefix is stripped the rest must be an integer; "12a" or "c12" (lowercase
      ' prefix) is rejected here.
      If Not Integer.TryParse(strChannelID, intChannelID) Then
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0259", _
                          "Cannot process command node. Channel ID is not an integer.", _
                          ExtractFirstFewCharsFromStringAndAddEllipsis(node.OuterXml, 50))
        Return
      End If
      strChannelValue = node.GetAttributeAsString("value")

      strPriority = node.GetAttributeAsString("priority")
      If String.Compare(strPriority, "HIGH", True) = 0 Then blnHighPriority = True

      ' IDs of zero or less pass the parse but are silently ignored.
      If intChannelID > 0 Then WriteToChannel(strSourceOfXml, intChannelID, strChannelValue, False)

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0260", _
                      "Channel dump failed. Could not update CurrentIO records in Realtime database.", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Starts a read of all data, using the message record GUID as the read's label. It uses ioNone
  ''' here, while the startup read in NewCore uses ioEraseHours.
  ''' </summary>
  Private Sub ProcessCommandXml_ReadAllData(strSourceOfXml As String, node As XmlNode, msgRecordGuid As Guid)
    Try
      Me.ReadAll(msgRecordGuid.ToString(), IOSMainCore.ReadAllOption.ioNone)
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                                  "C6IOS-0350", "Read all data failed.", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Walks every channel, and only channels that are IOSChannel instances recreate their alarm. An
  ''' exception stops the walk, so channels after the failing one are not processed.
  ''' </summary>
  Private Sub ProcessCommandXml_RecreateAllAlarms()
    Try
      For Each channelCore As IOSChannelCore In mChannelsManager.Channels.Values

        Dim channel As IOSChannel = TryCast(channelCore, IOSChannel)
        If channel IsNot Nothing Then channel.RecreateAlarm()
      Next

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                            "C6IOS-0000", "Recreate alarm records failed.", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Refreshes the channels listed in the command's value attribute.
  ''' </summary>
  ''' <param name="strSourceOfXml">Identifies the source of the incoming XML (for logging).</param>
  ''' <param name="node">Single 'Command' XML node</param>
  ''' <param name="msgRecordGuid">Supplies the GUID of the message record that contains the command list.</param>
  Private Function ProcessCommandXml_RefreshSelectedChannels(strSourceOfXml As String, node As XmlNode, _
                                                        msgRecordGuid As Guid) As Boolean

    ' Returns True only when the base refresh reports that it started, which makes the caller
    ' report INPROCESS for the whole message.
    Try
      Dim strXAttributeValue As String
      strXAttributeValue = node.GetAttributeAsString("value")

      ' We should sanity-check the incoming message GUID - our expectations are that we 
      '   will only receive one RefreshSelectedChannels command in an incoming message, which
      '   should be the only command in the message. If this is the case, the message record
      '   will be set to state=DONE when the RefreshSelectedChannels finishes.
      '   If not, the requestor will be waiting forever for state to change to DONE.
      If msgRecordGuid <> Nothing Then
        ' Comparing the Guid to Nothing compares it to Guid.Empty. Only siblings after this
        ' command are checked, so a refresh that has other commands before it still keeps its
        ' GUID.
        If Not node.NextSibling Is Nothing Then
          MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0269", _
                                      "A RefreshSelectedChannels command should be the only command in the message. The command state might not be changed to DONE at the appropriate time.")
          ' But we'll still process the command because we don't know of any valid scenarios that might be happening.
          ' If we reset to Nothing, the state will never be changed to DONE because no one told us to do that.
          msgRecordGuid = Nothing
        End If
      End If

      ' An empty value attribute starts nothing and returns False, so the message state stays
      ' DONE.
      If Len(strXAttributeValue) = 0 Then Return False

      ' Passing Guid.Empty here means no message record is completed when the refresh finishes.
      Return Me.RefreshSelectedChannels(strXAttributeValue, msgRecordGuid)
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                      "C6IOS-0270", _
                      "RefreshSelectedChannels failed.", ex)
    End Try
    Return False
  End Function


  ''' <summary>
  ''' The id attribute selects one device or, with "*", every device. The value attribute must parse
  ''' as a Boolean.
  ''' </summary>
  Private Sub ProcessCommandXml_SetDeviceSimulationMode(strSourceOfXml As String, node As XmlNode)
    Try
      Dim strDeviceID As String
      Dim intDeviceID As Integer
      Dim blnAllDevices As Boolean

      strDeviceID = node.GetAttributeAsString("id")
      ' Any id that is neither "*" nor a whole number leaves intDeviceID at 0. For example, "abc"
      ' fails IsNumeric, and "3.5" passes IsNumeric but fails Integer.TryParse; both are then
      ' rejected by the next check, as is "0".
      If strDeviceID = "*" Then
        blnAllDevices = True
      ElseIf IsNumeric(strDeviceID) Then
        Integer.TryParse(strDeviceID, intDeviceID)
      End If
      If intDeviceID = 0 AndAlso Not blnAllDevices Then
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0303", _
                        String.Format("Invalid device ID '{0}'. Cannot SetDeviceSimulationMode.", strDeviceID))
        Return
      End If

      ' A Nothing result means the value attribute is missing or not a valid Boolean; no device is
      ' changed in that case.
      Dim blnValue As Boolean? = node.GetAttributeAsBoolean("value")
      If Not blnValue.HasValue Then
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0304", _
                        String.Format("'{0}' does not specify a valid value. Cannot SetDeviceSimulationMode.", "value"))
        Return
      End If

      If blnAllDevices Then
        ' Applies the same setting to every device in the manager, whatever its current mode.
        For Each device As IOSDeviceCore In Me.DevicesManager.Devices.Values
          device.SetSimulate(blnValue.GetValueOrDefault)
        Next
      Else
        Dim deviceCore As IOSDeviceCore = Nothing
        ' A numeric ID with no matching device is logged and ignored.
        If Me.DevicesManager.Devices.TryGetValue(intDeviceID, deviceCore) Then
          deviceCore.SetSimulate(blnValue.GetValueOrDefault)
        Else
          MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0305", _
            String.Format("'{0}' is not a valid device ID. Cannot SetDeviceSimulationMode.", intDeviceID))
          Return
        End If
      End If

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0306", _
                        "SetDeviceSimulationMode failed.", ex)
    End Try
  End Sub


  ''' <summary>
  ''' Uses the same id rules as the simulation-mode handler: "*" means every device, a positive
  ''' whole number means one device, and anything else is rejected.
  ''' </summary>
  Private Sub ProcessCommandXml_EraseHDRForDevice(strSourceOfXml As String, node As XmlNode)
    Try
      Dim strDeviceID As String
      Dim intDeviceID As Integer
      Dim blnAllDevices As Boolean

      strDeviceID = node.GetAttributeAsString("id")
      If strDeviceID = "*" Then
        blnAllDevices = True
      ElseIf IsNumeric(strDeviceID) Then
        Integer.TryParse(strDeviceID, intDeviceID)
      End If
      If intDeviceID = 0 AndAlso Not blnAllDevices Then
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0307", _
                        String.Format("Invalid device ID '{0}'. Cannot EraseHDRForDevice.", strDeviceID))
        Return
      End If

      If blnAllDevices Then
        For Each device As IOSDeviceCore In Me.DevicesManager.Devices.Values
          ' Each device is cast to IOSDevice before erasing. If the cast or the erase throws, the
          ' exception is caught below, and the devices after it are not erased.
          CType(device, IOSDevice).EraseHDR()
        Next
      Else
        Dim deviceCore As IOSDeviceCore = Nothing
        If Me.DevicesManager.Devices.TryGetValue(intDeviceID, deviceCore) Then
          CType(deviceCore, IOSDevice).EraseHDR()
        Else
          MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0308", _
            String.Format("'{0}' is not a valid device ID. Cannot EraseHDRForDevice.", intDeviceID))
          Return
        End If
      End If

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0309", _
                        "EraseHDRForDevice failed.", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Reloads the audit definitions through the audit manager; there are no attributes to read.
  ''' </summary>
  Private Sub ProcessCommandXml_ReadIOAuditDefinitions()
    Try
      mAuditManager.ReadAuditDefinitions()

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                            "C6IOS-0000", "Read I/O audit definitions failed.", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Starts an audit identified by sourceid. A command without a sourceid is dropped without any
  ''' log message.
  ''' </summary>
  Private Sub ProcessCommandXml_StartIOAudit(strSourceOfXml As String, node As XmlNode)
    Try
      'Get sourceid
      Dim sourceid As String = node.GetAttributeAsString("sourceid")
      If String.IsNullOrEmpty(sourceid) Then Return

      Dim desc As String = node.GetAttributeAsString("desc")
      Dim channelList As String = node.GetAttributeAsString("channels")
      Dim xml As String

      'Get channel id's
      If Not String.IsNullOrEmpty(channelList) Then
        xml = TranslateIOAuditChannelListIntoXml(channelList)
      Else
        xml = GetIOChannelChildNodesXml(node)
      End If

      'Add Audit.
      AuditManager.StartAudit(desc, sourceid, xml)
      Return

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0351", _
                            "ProcessCommandXml_StartIOAudit failed.", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Turns a comma-separated ID list into concatenated IOChannel elements. For example, "C5,c7,,9"
  ''' splits into four entries: "C5" becomes id 5, "c7" becomes id 7, the empty entry adds nothing
  ''' to the join, and 9 stays 9.
  ''' </summary>
  Private Function TranslateIOAuditChannelListIntoXml(channelList As String) As String
    Try
      If String.IsNullOrEmpty(channelList) Then Return Nothing

      Dim channelIDs() As String

      channelIDs = channelList.Split(","c)
      For m As Integer = 0 To channelIDs.Length - 1

        Dim sChannelID As String = channelIDs(m)
        If Not String.IsNullOrEmpty(sChannelID) Then
          ' Unlike WriteToChannel, this strips the prefix in either case.
          If sChannelID.StartsWith("C") OrElse sChannelID.StartsWith("c") Then sChannelID = sChannelID.Substring(1)

          'NOTE: this gets the unit id for the channel.
          Dim ID As Integer = 0
          If Integer.TryParse(sChannelID, ID) Then

            Dim channel As IOSChannelCore = Nothing
            Dim sUnitId As String = String.Empty
            ' A channel that the manager does not know still gets an element, with an empty
            ' unitid.
            If ChannelsManager.Channels.TryGetValue(ID, channel) Then sUnitId = channel.UnitId.ToString

            ' The array entry is replaced in place, so the join below yields, for example,
            ' <IOChannel id="5" unitid="u"/> for a channel 5 with unit u.
            channelIDs(m) = String.Format("<{0} {1}=""{2}"" {3}=""{4}""/>", "IOChannel", "id", sChannelID, "unitid", sUnitId)
          End If
        End If
      Next

      Return String.Join("", channelIDs)

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0352", _
                             "TranslateIOAuditChannelListIntoXml failed.", ex)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Collects the outer XML of the IOChannel elements under a command, in the same form that
  ''' TranslateIOAuditChannelListIntoXml produces.
  ''' </summary>
  Private Function GetIOChannelChildNodesXml(node As XmlNode) As String
    Try
      Dim channelNodes As XmlNodeList
      ' The search is relative to this node, so only IOChannel elements under this command
      ' are collected.
      channelNodes = node.SelectNodes(".//IOChannel")
      ' Returns Nothing when there are no IOChannel elements, which StartAudit then receives as
      ' its channel XML.
      If channelNodes Is Nothing OrElse channelNodes.Count = 0 Then Return Nothing

      ' VB arrays are declared by upper bound, so Count - 1 gives exactly Count slots.
      Dim channels(channelNodes.Count - 1) As String
      For ii As Integer = 0 To (channelNodes.Count - 1)
        channels(ii) = channelNodes(ii).OuterXml
      Next

      Return String.Join("", channels)

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0353", _
                            "GetIOChannelChildNodesXml failed.", ex)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Stops an audit by sourceid if one is given, otherwise by id through StopAudit2. A command with
  ''' neither attribute does nothing and logs nothing.
  ''' </summary>
  Private Sub ProcessCommandXml_StopIOAudit(strSourceOfXml As String, node As XmlNode)
    Try
      Dim sourceid As String
      sourceid = node.GetAttributeAsString("sourceid")
      If Not String.IsNullOrEmpty(sourceid) Then
        AuditManager.StopAudit(sourceid)
        Return
      End If

      Dim id As String
      id = node.GetAttributeAsString("id")
      If Not String.IsNullOrEmpty(id) Then
        AuditManager.StopAudit2(id)
        Return
      End If

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0354", _
                            "ProcessCommandXml_StopIOAudit failed.", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Stops every running audit; the command's attributes are not read.
  ''' </summary>
  Private Sub ProcessCommandXml_StopAllIOAudits(strSourceOfXml As String, node As XmlNode)
    Try
      AuditManager.StopAllAudits()

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0355", _
                            "ProcessCommandXml_StopAllIOAudits failed.", ex)
    End Try
  End Sub

#End Region  'Check C6IOCOMMAND In RealTime database

#Region "New code from IOCore"


#Region "Properties and Global Variables"

  ''' <summary>
  ''' Declared WithEvents so the Handles clauses below are bound as soon as NewCore assigns the
  ''' interval.
  ''' </summary>
  Private WithEvents mChannelDumpInterval As ClockInterval
  Private WithEvents mRestartLogFileInterval As ClockInterval
  Private WithEvents mCheckIOCommandRecordsInterval As ClockInterval

#End Region


  ''' <summary>
  ''' The handler is attached before NewCore runs, so startup messages go through MessageHandler.
  ''' Any failure in NewCore throws out of this constructor.
  ''' </summary>
  Public Sub New(cmdLine As String)
    MyBase.New(New ClockIntervals(Nothing, Nothing))
    mLogFile = New ZZLogFile

    Dim intSelectedDahsID As Integer = GetDAHSIDFromCommandLine(cmdLine)

    ' We must hook up to the MessageRaising class else the logger messages won't be generated
    AddHandler MessageRaising.LantarelMessage, AddressOf MessageHandler

    NewCore(intSelectedDahsID)
  End Sub


#Region "Logging"

  ''' <summary>
  ''' Every message that gets past the severity filter is written with a flush to disk, because the
  ''' flag is always True.
  ''' </summary>
  Private Sub MessageHandler(sender As Object, e As MessageEventArgs)
    Dim blnWriteMessageToLogFile As Boolean = True

    ' Skip the Verbose and UnusualEvent severity messages unless extra trace messages are enabled
    If Me.mSelectedDahs IsNot Nothing AndAlso Not Me.mSelectedDahs.ExtraTraceMsgsEnabled Then
      ' Verbose and UnusualEvent messages are dropped only once the settings are loaded and extra
      ' trace messages are off.
      If e.Severity = SeverityLevel.Verbose OrElse e.Severity = SeverityLevel.UnusualEvent Then Return
    End If

    ' Write the log file entry for messages meeting the minimum level
    WriteToLog(e.TextAndSeverity, blnWriteMessageToLogFile)
  End Sub

#End Region

#Region "New"

  ''' <summary>
  ''' Performs setup in a fixed order. Settings must come first, because the log directory and
  ''' SiteID come from them. The database layer must be ready before SiteID setup, and both must be
  ''' ready before the connection tests, the unit names and the managers. Any failed step throws.
  ''' </summary>
  Protected Sub NewCore(dahsID As Integer)
    Static blnNewCoreCalled As Boolean

    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0026", "Initializing...")
    ' A VB Static local in an instance method is kept per instance, so this stops NewCore from
    ' running twice on the same object. The Initializing message is still raised before the check.
    If blnNewCoreCalled Then Throw New InvalidOperationException("Cannot set up instance more than once. [C6IOS-0027]")
    blnNewCoreCalled = True

    ' Load ini file
    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0028", "Loading INI file...")
    Dim strRefreshAction As String
    Try
      ' A failure to load the settings is rethrown with code C6IOS-0029, keeping the original
      ' exception as the inner one.
      mSelectedDahs = New ZZSelectedDahs(dahsID, True, ZZIniFileWrapper.AppCategoryProcessorAffinity.IOS)
    Catch ex As Exception
      Throw New Exception("Could not load Cedar INI file. [C6IOS-0029]", ex)
    End Try
    MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, _
      "C6IOS-0179", "SiteID=" & Me.mSelectedDahs.SiteID)
    MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, _
      "C6IOS-0180", "CedarDir=" & Me.mSelectedDahs.CedarDir)
    MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, _
      "C6IOS-0181", "CedarLogsDir=" & Me.mSelectedDahs.CedarLogsDir)
    MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, _
      "C6IOS-0182", "CedarSystemDir=" & Me.mSelectedDahs.CedarSystemDir)
    MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, _
      "C6IOS-0183", "SqlConnectionString_Alarms=" & Me.mSelectedDahs.SqlConnectionString_Alarms)
    MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, _
      "C6IOS-0184", "SqlConnectionString_Config=" & Me.mSelectedDahs.SqlConnectionString_Config)
    MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, _
      "C6IOS-0185", "SqlConnectionString_Data=" & Me.mSelectedDahs.SqlConnectionString_Data)
    MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, _
      "C6IOS-0186", "SqlConnectionString_DataShortTerm=" & Me.mSelectedDahs.SqlConnectionString_DataShortTerm)
    MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, _
      "C6IOS-0187", "SqlConnectionString_Realtime=" & Me.mSelectedDahs.SqlConnectionString_Realtime)
    MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, _
      "C6IOS-0246", "AutoOutputEnabled=" & Me.mSelectedDahs.AutoOutputEnabled)

    ' Start log file and set up restart-log-file interval for midnight
    StartLog()
    ' Repeats every 86400 seconds, which is one day; its handler starts a new log file.
    mRestartLogFileInterval = Intervals.AddRepeatingInterval(86400, 0, 0, WhenToFireEnum.EndOfInterval, 0, "Restart IOS log file", Nothing, EnabledEnum.Enabled)


    ' Initialize DBIL
    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0030", "Initializing DBIL...")
    mDBIL = New DBILMain(My.Application.Info.Title)
    mDBIL.AreExtraTraceMessagesEnabled = mSelectedDahs.ExtraTraceMsgsEnabled


    ' Set up and verify SiteID
    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0031", "Initializing SiteID...")
    ' The SiteID is registered together with all five connection strings; if this fails, setup
    ' aborts.
    If Not mDBIL.SetupSiteID(mSelectedDahs.SiteID, _
                             mSelectedDahs.SqlConnectionString_Config, _
                             mSelectedDahs.SqlConnectionString_Alarms, _
                             mSelectedDahs.SqlConnectionString_Data, _
                             mSelectedDahs.SqlConnectionString_DataShortTerm, _
                             mSelectedDahs.SqlConnectionString_Realtime, _
                             True, _
                             False) Then
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0032", "Cannot set up SiteID.")
      Throw New Exception("Cannot set up SiteID. [C6IOS-0033]")
    End If

    ' Verify DB connection
    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0034", "Testing ConfigDB database connection...")
    ' Retries for up to about four minutes before giving up, see NewCore_TestConfigDBConnection.
    If Not NewCore_TestConfigDBConnection() Then
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0035", "Cannot connect to Config database.")
      Throw New Exception("Cannot connect to Config database. [C6IOS-0036]")
    End If
    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0037", "Testing database connections...")
    If Not mDBIL.TestConnections2(SiteID, True, True, True, False, True, True) Then
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0038", "Cannot connect to database(s).")
      Throw New Exception("Cannot connect to database(s). [C6IOS-0039]")
    End If

    MessageRaising.RaiseMessage(SeverityLevel.Important, "C6IOS-0040", "Skipping mutex checks")
    MessageRaising.RaiseMessage(SeverityLevel.Important, "C6IOS-0041", "Skipping IOSW monitor manager")


    ' Initialize internal state
    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0042", "Initializing internal state...")
    strRefreshAction = "setup audit manager"
    ' The audit manager is created before the device and channel managers, and it receives this
    ' instance.
    mAuditManager = New IOSAuditManager(Me)

    'Load unit names
    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0043", "Loading unit names...")
    mUnitNames = New UnitNamesCollection(SiteID, mDBIL.CedarDBConfig)

    ' Setup devices and channels
    mDevicesManager = New IOSDevicesManager(Me)
    ' Both managers are built with this instance and then handed to the base class, which sets up
    ' the queues for them.
    mChannelsManager = New IOSChannelsManager(Me)

    MyBase.InitializeQueuesDevicesChannels(mDevicesManager, mChannelsManager)

    ' Setup channel alarms
    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0242", "Setting up channel alarms...")
    ' Channel alarm monitors are set up only after the base class has initialized the devices and
    ' channels.
    mChannelsManager.SetupChannelAlarmMonitors()


    ' If this code is going to log a lot of stuff, set breakpoint here to debug the above code
    Debug.Assert(True)
    ' Set simulation mode
    mDevicesManager.SetIsClockSetAllowed(SelectedDahs.AutoOutputEnabled)

    ' Set up intervals
    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0049", "Setting up intervals...")
    ' Drives PerformChannelDump on each expiry, using the dump frequency and sequence constants.
    mChannelDumpInterval = MyBase.Intervals.AddRepeatingInterval(cChannelDumpFrequencySeconds, 0, cIntervalSequence_ChannelDump, WhenToFireEnum.EndOfInterval, 0, "IOS channel dump", Nothing, EnabledEnum.Enabled)
    ' Drives CheckIOCommandRecords through the fast repeating interval.
    mCheckIOCommandRecordsInterval = MyBase.Intervals.AddFastRepeatingInterval(clngCheckIOCommandMsgsFrequency, "Check C6IOCOMMAND messages", Nothing)

    'Clean up old message records
    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0313", String.Format("Deleting old {0} message records...", "C6IOCOMMAND"))
    ' Old command records are removed before the startup read of all data.
    DeleteOldMsgRecords()


    ' Done
    MessageRaising.RaiseMessage(SeverityLevel.System, "C6IOS-0050", "IOS setup completed successfully.")

    'Reading IOS init data upon startup
    ReadAll("[C6IOS-0251] IOS initialization", IOSMainCore.ReadAllOption.ioEraseHours)

    ' Flush log to disk
    If mLogFile IsNot Nothing Then
      ' The flush takes the log lock because interval handlers may already be writing to the log.
      SyncLock mLogFileLockObject
        mLogFile.Flush()
      End SyncLock
    End If

  End Sub

  ''' <summary>
  ''' Tests the read-only Config connection repeatedly. The first attempt is immediate, and each
  ''' later attempt follows a 10-second pause (40 sleeps of 250 ms). Returns True on the first
  ''' success, and False once retries run out or an exception occurs.
  ''' </summary>
  Private Function NewCore_TestConfigDBConnection() As Boolean
    ' 240 seconds expressed in ticks, so it can be compared with a difference of Date.Ticks
    ' values.
    Const MaxDelay As Long = TimeSpan.TicksPerSecond * 240
    Dim blnSuccess As Boolean = False
    Dim intI As Integer = 0
    Dim timestampStart As Date = NowLocal()

    Try
      Do
        If intI > 0 Then
          For j As Integer = 1 To 40
            'Wait for 10 seconds between attempts so that the logs don't fill up with failure messages.
            System.Threading.Thread.Sleep(250)
          Next
        End If
        intI += 1

        If mDBIL.TestConfigDBReadOnlyConnection(SiteID) Then
          blnSuccess = True
        Else
          MessageRaising.RaiseMessage(SeverityLevel.Warning, _
            "C6IOS-0051", "Attempt " & intI & ": can't connect (read-only) to Config database.")
        End If

        ' Retries while failing, as long as fewer than two attempts have been made or no more than
        ' 240 seconds have passed. Math.Abs keeps a backward clock change from ending the loop
        ' early. At least two attempts are always made.
        If Not blnSuccess AndAlso ((intI < 2) OrElse (Math.Abs(NowLocal().Ticks - timestampStart.Ticks) <= MaxDelay)) Then Continue Do
        Exit Do

      Loop

      Return blnSuccess

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, _
        "C6IOS-0052", "Could not test connection to Config database.", ex)
      Return False

    End Try
  End Function

  ''' <summary>
  ''' Deletes old C6IOCOMMAND message records, logging how many were removed. A failure is only
  ''' logged and does not stop startup.
  ''' </summary>
  Private Sub DeleteOldMsgRecords()
    Dim threshold As Date
    Dim nDeleted As Integer
    Const IntegralTime As Integer = 3600 'seconds

    Try
      'Delete records older than the start of the current hour.
      threshold = ZZDateMethods.CalculateIntegralTime(Date.Now, IntegralTime, ZZDateMethods.IntegralTimeDirection.PreviousIntegral)

      MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, _
                                      "C6IOS-0314", String.Format("Deleting old message records (before {0:yyyy/MM/dd HH:mm:ss}, including records with State=NULL)...", threshold))
      ' The True argument also covers records whose State is NULL, as the log text says; nDeleted
      ' receives the count.
      If mDBIL.CedarDBRealtime.DeleteOldMessageRecords(SiteID, _
                          "C6IOCOMMAND", threshold, True, nDeleted) Then
        MessageRaising.RaiseMessage(SeverityLevel.MiscInfo, "C6IOS-0315", String.Format("Deleted {0} old Message records.", nDeleted))
      Else
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0316", "Could not delete old Message records.")
      End If

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0317", "Could not delete old Message records.", ex)
    End Try

  End Sub
#End Region

#Region "Properties"

  ''' <summary>
  ''' Returns Nothing until NewCore has loaded the settings.
  ''' </summary>
  Public ReadOnly Property SiteID As String
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      If mSelectedDahs IsNot Nothing Then Return mSelectedDahs.SiteID
      Return Nothing
    End Get
  End Property

  Friend ReadOnly Property SelectedDahs As ZZSelectedDahs
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return mSelectedDahs
    End Get
  End Property

  Friend ReadOnly Property DBIL As DBILMain
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return mDBIL
    End Get
  End Property

  Public ReadOnly Property UnitNames As UnitNamesCollection
    Get
      Return mUnitNames
    End Get
  End Property

  Friend ReadOnly Property AuditManager As IOSAuditManager
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return mAuditManager
    End Get
  End Property

  ''' <summary>
  ''' Makes the base class's interval collection available to other types in this assembly and to
  ''' subclasses.
  ''' </summary>
  Protected Friend ReadOnly Property Intervals As ClockIntervals
    <System.Diagnostics.DebuggerStepThrough()>
    Get
      Return MyBase.Intervals
    End Get
  End Property

#End Region

#Region "Logging"

  ' Restarts the log file

  Private Sub mRestartLogFileInterval_IntervalExpired(sender As Object, e As EventArgs) Handles mRestartLogFileInterval.IntervalExpired
    ' Queue information is written to the old log before StartLog closes it.
    MyBase.QueuesManager.WriteQueueInfoToLog()
    StartLog()
    WriteToLog("Restarted log file [C6IOS-0248]")
  End Sub

  ''' <summary>
  ''' Closes any active log and opens a new file in the logs directory. The file is named from the
  ''' current time, written with periods instead of colons, and the process ID padded to five
  ''' digits, for example 00042 for process 42. The "_r" suffix marks a restarted log.
  ''' </summary>
  Private Sub StartLog()
    Dim strNewLogFNAppendix As String = String.Empty

    SyncLock (mLogFileLockObject)

      ' Stop current log file
      If mLogFile IsNot Nothing AndAlso mLogFile.IsActive Then
        mLogFile.StopLog()
        strNewLogFNAppendix = "_r"
      End If

      ' Start new log file
      If mLogFile Is Nothing Then
        mLogFile = New ZZLogFile
      End If
      ' If the logs directory does not exist, no file is started; the SiteID lines below are still
      ' passed to the existing log object.
      If System.IO.Directory.Exists(mSelectedDahs.CedarLogsDir) Then
        Dim strLogFN As String = IO.Path.Combine(mSelectedDahs.CedarLogsDir, _
          String.Format("IOS6 {0:yyyy-MM-dd HH.mm.ss}.{1:00000}{2}.log", NowLocal, Process.GetCurrentProcess.Id, strNewLogFNAppendix))
        If Not mLogFile.StartLog(strLogFN, My.Application.Info.Title, ZZLogFile.LogFileOptions.ShowMilliseconds Or ZZLogFile.LogFileOptions.ShowTimestamp Or ZZLogFile.LogFileOptions.ShowThreadID) Then
          MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0054", "Cannot create log file.")
        End If
      End If
      'Redefine siteid param changes so they show in the log file
      WriteToLog("SiteID=" & SiteID)
      ' WriteToLog takes the same lock again from inside this SyncLock; that works because
      ' SyncLock is re-entrant on the same thread.
      WriteToLog("AutoOutputEnabled=" & mSelectedDahs.AutoOutputEnabled)
    End SyncLock

  End Sub

  ''' <summary>
  ''' Writes the message into the logger.
  ''' </summary>
  ''' <param name="msg">Mandatory. Message to log.</param>
  ''' <param name="flushToDisk">Optional. Default = False. Set to true to flush all pending writes from disk cache to disk.</param>
  ''' <remarks></remarks>
  Friend Sub WriteToLog(msg As String, Optional ByVal flushToDisk As Boolean = False)
    ' The Nothing check covers calls made after Dispose has released the log file.
    SyncLock mLogFileLockObject
      If mLogFile IsNot Nothing Then mLogFile.WriteToLog(msg, flushToDisk)
    End SyncLock
  End Sub

  ''' <summary>
  ''' Writes several lines as one call under the lock, so no other thread's lines are placed between
  ''' them.
  ''' </summary>
  Friend Sub WriteToLog(msg() As String, Optional ByVal flushToDisk As Boolean = False)
    SyncLock mLogFileLockObject
      If mLogFile IsNot Nothing Then mLogFile.WriteToLog(msg, flushToDisk)
    End SyncLock
  End Sub

#End Region

#Region "Message handling"

  ' Check IO commands in database
  Private Sub mCheckIOCommandRecordsInterval_IntervalExpired(sender As Object, e As EventArgs) Handles mCheckIOCommandRecordsInterval.IntervalExpired
    ' Runs whenever the fast command-check interval fires.
    CheckIOCommandRecords()
  End Sub

#End Region

#Region "Dump channels data"


  ' Dump channels data
  Private Sub mChannelDumpInterval_IntervalExpired(sender As Object, e As EventArgs) Handles mChannelDumpInterval.IntervalExpired
    ' NOTE: This can run on any thread
    If Not (CType(sender, ClockInterval)).Enabled Then Return

    ' Called only while the interval is still enabled; a disabled interval's late events are
    ' ignored.
    PerformChannelDump()
  End Sub

  ''' <summary>
  ''' Chooses how much to dump. The first call, or a change in any device's communication-fault
  ''' state since the last call, dumps all channels; otherwise only the special channels are dumped.
  ''' For example, if device A goes from no fault to fault, one dump covers all channels, and the
  ''' next one covers special channels only unless something else changes.
  ''' </summary>
  Friend Sub PerformChannelDump()
    ' A per-instance Static list, built on the first call; devices added to the manager afterwards
    ' are not tracked.
    Static sContextList As List(Of DeviceCommFailContext)
    Dim commFaultStateChanged As Boolean = False
    Dim channelSelection As IOSChannelsManagerBase.ChannelsToIncludeInCurrentIOXml
    Dim currentDevice As IOSDeviceCore

    If sContextList Is Nothing Then
      ' Initialize our list of contexts with information about each defined device
      sContextList = New List(Of DeviceCommFailContext)

      For Each currentDevice In Me.DevicesManager.Devices.Values
        sContextList.Add(New DeviceCommFailContext With {.Device = currentDevice, _
                                                        .PreviousWatchdogStatusIsCommFault = currentDevice.WatchdogStatusIsCommFault})
      Next

      ' If we didn't have any devices, we won't enen have one context, but we'll
      'defintiely change the comm status
      commFaultStateChanged = True
    End If

    ' Loop through our list of devices to see if any communication fault state
    '   changed.
    For Each thisContext As DeviceCommFailContext In sContextList
      Dim currentCommFaultStatus As Boolean = thisContext.Device.WatchdogStatusIsCommFault

      ' Xor is True only when the two states differ, so a change in either direction triggers a
      ' full dump.
      If currentCommFaultStatus Xor thisContext.PreviousWatchdogStatusIsCommFault Then

        commFaultStateChanged = True

        ' The current comm fault no longer matches the previous comm state
        '   for this device. Update the context.
        thisContext.PreviousWatchdogStatusIsCommFault = currentCommFaultStatus
      End If

    Next

    ' Read all channels if anything changed. Otherwise, just read the special channels.
    channelSelection = IOSChannelsManagerBase.ChannelsToIncludeInCurrentIOXml.SpecialChannelsOnly
    If commFaultStateChanged Then
      channelSelection = IOSChannelsManagerBase.ChannelsToIncludeInCurrentIOXml.AllChannels
    End If

    PerformChannelDumpCore(channelSelection, Nothing)
  End Sub

  ''' <summary>
  ''' Dumps only the given channel IDs; the comm-fault tracking above is neither used nor updated
  ''' here.
  ''' </summary>
  Friend Sub PerformChannelDump(channelIDs As IEnumerable(Of Integer))
    PerformChannelDumpCore(IOSChannelsManagerBase.ChannelsToIncludeInCurrentIOXml.SelectedChannelsOnly, channelIDs)
  End Sub

  ''' <summary>
  ''' Builds the CurrentIO XML, with the audit status record always added first, writes it to the
  ''' Realtime database, and then writes the health items.
  ''' </summary>
  Private Sub PerformChannelDumpCore(channelSelection As IOSChannelsManagerBase.ChannelsToIncludeInCurrentIOXml, _
                                       channelIDs As IEnumerable(Of Integer))
    Static sDumpXmlAsErrorJustOccurred As Boolean
    Try
      Dim iOAuditStatusCurrentIORecord As New CurrentIOToWrite With {.IOID = "IOS6.IOAuditStatus", _
                                                                     .XValue = mAuditManager.GetXmlForUpdatingActiveAuditStatusCurrentIORecord}

      'Send the IO channel list to cedar.
      Dim currentIOToWriteList As New List(Of CurrentIOToWrite)
      currentIOToWriteList.Add(iOAuditStatusCurrentIORecord)

      Dim healthStatus As IOSSummaryHealthEnum
      Dim fullXML As String
      fullXML = GetXmlForUpdatingCurrentIORecords(channelSelection, channelIDs, currentIOToWriteList, healthStatus)

      ' Once shutdown has started, neither the CurrentIO nor the health write is made.
      If Not mShutdownStarted Then
        If mDBIL.CedarDBRealtime.UpdateCurrentIOMultiple(SiteID, fullXML) Then
          MessageRaising.RaiseMessage(SeverityLevel.Detailed, "C6IOS-0066", _
                                      String.Format("Channel dump succeeded ({0}).", channelSelection.ToString))
        Else
          MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0067", _
                                      String.Format("Channel dump failed ({0}).", channelSelection.ToString))
          ' This per-instance Static flag is never reset, so the failing dump XML is written to
          ' the log only once for the life of the object.
          If Not sDumpXmlAsErrorJustOccurred Then
            'NOTE: Limited error log spew by writing the message only the 1st time it occurs.  Otherwise we would fill the logs with this message every few minutes.
            sDumpXmlAsErrorJustOccurred = True
            WriteToLog(New String() {"========================================", "Channel dump XML [C6IOS-0188]", fullXML, "========================================"})
          End If
        End If

        ' Health is written after every dump attempt, whether or not the CurrentIO write
        ' succeeded.
        WriteCurrentHealth(healthStatus, "", cWriteCurrentHealthTimeout, False)
      End If

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                                  "C6IOS-0068", "Channel dump failed. Could not update CurrentIO records in Realtime database.", ex)
    End Try
  End Sub


  ''' <summary>
  ''' Writes two health items to the Realtime database: IOS6.AllCommsOK from the summary status, and
  ''' IOS6.AutoOutputsEnabled with twice the expiration timeout. At shutdown the timeout is 0, so
  ''' both expirations are 0.
  ''' </summary>
  Private Sub WriteCurrentHealth(allCommsOkHealthStatus As IOSSummaryHealthEnum, itemValue As String, expirationTimeout As Integer, blnOrderlyShutdownInProgress As Boolean)
    Static sDumpCurrHealthXmlAsErrorJustOccurred As Boolean
    Try
      'Grasping at straws here, but we are trying to mimic the XML generated by GetXmlForUpdatingCurrentIORecords
      Dim sb As New StringBuilder(250)
      ' Fragment conformance lets the writer emit two top-level items without a root element.
      Dim xw As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings() With {.ConformanceLevel = ConformanceLevel.Fragment})

      ' Only AllCommsOK counts as healthy. The awaiting-first-reads case replaces itemValue with
      ' its own text, and every other status, including Unknown at shutdown, passes itemValue
      ' unchanged.
      Select Case allCommsOkHealthStatus
        Case IOSSummaryHealthEnum.AllCommsOK
          Const StateItem As String = "IOS6.AllCommsOK"
          ZZCurrentHealthXmlMethods.WriteOneItem(xw, StateItem, True, ZZCurrentHealthXmlMethods.HealthStatusEnum.Healthy, itemValue, expirationTimeout)

        Case IOSSummaryHealthEnum.InitialValueAwaitingReads
          Const StateItem As String = "IOS6.AllCommsOK"
          ZZCurrentHealthXmlMethods.WriteOneItem(xw, StateItem, True, ZZCurrentHealthXmlMethods.HealthStatusEnum.NotHealthy, "Waiting for first reads", expirationTimeout)

        Case Else
          'All other out comes that are not healthy.
          Const StateItem As String = "IOS6.AllCommsOK"
          ZZCurrentHealthXmlMethods.WriteOneItem(xw, StateItem, True, ZZCurrentHealthXmlMethods.HealthStatusEnum.NotHealthy, itemValue, expirationTimeout)

      End Select

      Dim healthStatus As ZZCurrentHealthXmlMethods.HealthStatusEnum = ZZCurrentHealthXmlMethods.HealthStatusEnum.Healthy
      Dim itemValue2 As String = "enabled"

      ' Record the health of the auto-outputs feature. It is disabled if an orderly shutdown 
      '   was called or if the AutoOutputEnabled setting is false.
      If blnOrderlyShutdownInProgress Then  ' Always show shutdown status as red
        healthStatus = ZZCurrentHealthXmlMethods.HealthStatusEnum.NotHealthy
        itemValue2 = "Orderly shutdown"
      ElseIf Not Me.mSelectedDahs.AutoOutputEnabled Then
        healthStatus = ZZCurrentHealthXmlMethods.HealthStatusEnum.NotHealthy
        itemValue2 = "disabled"
      End If

      ' Don't change the xw variable to a different variable. We want to append this second state record to the existing StringBuilder
      ZZCurrentHealthXmlMethods.WriteOneItem(xw, "IOS6.AutoOutputsEnabled", _
                                             False, healthStatus, itemValue2, expirationTimeout * 2)

      ' The writer buffers its output, so it must be flushed before the StringBuilder holds the
      ' complete XML.
      xw.Flush()
      Dim msgCurrHealthXml As String = sb.ToString

      If mDBIL.CedarDBRealtime.UpdateCurrentHealthMultiple(SiteID, msgCurrHealthXml) Then
        MessageRaising.RaiseMessage(SeverityLevel.Detailed, "C6IOS-0364", String.Format("CurrentHealth write succeeded."))
      Else
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0365", _
                                    String.Format("CurrentHealth write failed; {0}", msgCurrHealthXml))
        ' Like the channel-dump flag, this is per-instance and never reset, so the failing XML is
        ' logged only once.
        If Not sDumpCurrHealthXmlAsErrorJustOccurred Then
          'NOTE: Limited error log spew by writing the message only the 1st time it occurs.  Otherwise we would fill the logs with this message every few minutes.
          sDumpCurrHealthXmlAsErrorJustOccurred = True
          Me.WriteToLog(New String() {"========================================", "CurrentHealth XML [C6IOS-0366]", msgCurrHealthXml, "========================================"})
        End If
      End If

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                                  "C6IOS-0367", "CurrentHealth write failed. Could not update CurrentHealth records in Realtime database.", ex)
    End Try
  End Sub


  ''' <summary>
  ''' Wraps the channel list and message GUID in a request object and returns the base class's
  ''' result, where True means a refresh was started.
  ''' </summary>
  Private Function RefreshSelectedChannels(channelList As String, msgRecordGuid As Guid) As Boolean

    Try
      ' Create wrapper request object.
      Dim req As New ChannelListRefreshRequest(Me, channelList, msgRecordGuid)

      ' Refresh the channels
      Return MyBase.RefreshSelectedChannels(req)

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                        "C6IOS-0292", "RefreshSelectedChannels failed.", ex)
    End Try

    Return False
  End Function

  ''' <summary>
  ''' Writes the XML that clears the IOS6.AllCommsOk CurrentIO record; it is called only from
  ''' Dispose, before the final health write.
  ''' </summary>
  Private Sub ClearAllCommsOkCurrentIORecord()
    Try
      Dim fullXML As String
      fullXML = GetXmlForClearingAllCommsOkCurrentIORecord()

      If mDBIL.CedarDBRealtime.UpdateCurrentIOMultiple(SiteID, fullXML) Then
        MessageRaising.RaiseMessage(SeverityLevel.Detailed, "C6IOS-0361", _
                                    "Clear IOS6.AllCommsOk CurrentIO record succeeded.")
      Else
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0362", _
                                    "Clear IOS6.AllCommsOk CurrentIO record failed.")
      End If

    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                                  "C6IOS-0363", "ClearAllCommsOkCurrentIORecord failed.", ex)
    End Try
  End Sub


#End Region

#Region "Unsorted code"

  ''' <summary>
  ''' Holds a device and the communication-fault state it had at the previous channel dump.
  ''' </summary>
  Private Class DeviceCommFailContext

    Public Property Device As IOSDeviceCore

    Public Property PreviousWatchdogStatusIsCommFault As Boolean

  End Class

#End Region

#Region "IDisposable Support"
  ''' <summary>
  ''' Set at the end of every Dispose call, so the cleanup runs at most once.
  ''' </summary>
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overrides Sub Dispose(disposing As Boolean)
    ' The shutdown flag is set before anything else, so a channel dump on another thread stops
    ' writing right away.
    If Not Me.disposedValue Then
      mShutdownStarted = True

      If disposing Then

        ' The record is cleared and the shutdown health written before the base class is disposed.
        ' The log is closed last, so messages raised during these steps are still logged.
        ClearAllCommsOkCurrentIORecord()
        WriteCurrentHealth(IOSSummaryHealthEnum.Unknown, "Orderly shutdown", 0, True)
        MyBase.Dispose(disposing)

        ' Close the log file
        If Me.mLogFile IsNot Nothing Then
          Me.mLogFile.Dispose()
          Me.mLogFile = Nothing
        End If
      End If

    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Overloads Sub Dispose()
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    ' Dispose(True) has already done the cleanup, so finalization is suppressed.
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#End Region
End Class
