' Holds every channel keyed by integer channel ID and the read groups keyed by group ID, and runs
' a one-time, three-stage setup over them. First, update types are settled in two passes. Next,
' the channels that take part in device reads are gathered into groups. Last, each group builds
' its request. Derived classes fill the channel dictionary through LoadDefinitions, and the setup
' stages walk only what that dictionary holds when they are called. After setup the class reads
' groups on demand, writes CurrentIO XML for all, listed or changed channels, and looks up channel
' values by numeric ID or by a "C"-prefixed string.
Imports Lantarel.C6.IOS.DataObjects
Imports Lantarel.C6.Messages

Public MustInherit Class IOSChannelsManagerBase
    Protected mParent As IOSMainCore
    ''' <summary>
    ''' Keyed by integer channel ID; the XML writer and every GetChannelValue overload look channels
    ''' up here.
    ''' </summary>
    Protected mChannels As IOSChannelDictionary
    ''' <summary>
    ''' Keyed by group ID string; within this class, entries are added only by SetupChannelGroups.
    ''' </summary>
    Protected mGroups As IOSChannelGroupDictionary

#Region " Constructors "

    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Friend Sub New(ByVal parent As IOSMainCore)
        '
        ' Initial setup
        mParent = parent
        mChannels = New IOSChannelDictionary("AllChannels")
        mGroups = New IOSChannelGroupDictionary

    End Sub

#End Region

#Region " Channel definitions "

    Protected Friend MustOverride Sub LoadDefinitions()

    Public ReadOnly Property Channels() As IOSChannelDictionary
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mChannels
        End Get
    End Property

    Public ReadOnly Property Groups() As IOSChannelGroupDictionary
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mGroups
        End Get
    End Property

#End Region

#Region " Select channel group "

    ''' <summary>
    ''' Simple enumeration used to indicate which Current IO channels to include when generating the
    ''' XML to update the Current IO status.
    ''' </summary>
    Public Enum ChannelsToIncludeInCurrentIOXml
        ''' <summary>
        ''' XML should include records for all channels.
        ''' </summary>
        AllChannels = 0
        OnlyChannelsInList = 1
        OnlyChannelsWithChangedData = 2
        ''' <summary>
        ''' These names are aliases with the values 1 and 2, so every comparison against
        ''' OnlyChannelsInList or OnlyChannelsWithChangedData also matches them.
        ''' </summary>
        SelectedChannelsOnly = OnlyChannelsInList
        SpecialChannelsOnly = OnlyChannelsWithChangedData
    End Enum

    ''' <summary>
    ''' An unknown group ID is ignored without raising a message.
    ''' </summary>
    Sub ReadGroup(ByVal groupID As String)
        Dim g As IOSChannelGroup = Nothing
        If mGroups.TryGetValue(groupID, g) Then
            g.Read()
        End If
    End Sub

    Public Sub DisableFastReadForAllGroups()
        For Each g As IOSChannelGroup In mGroups.Values
            g.DisableFastRead()
        Next
    End Sub

#End Region

#Region " Set up groups and determine read type for channels "

    Private fFirstPartComplete As Boolean
    ''' <summary>
    ''' First setup stage, guarded by fFirstPartComplete. A second call asserts in debug builds and
    ''' returns without redoing the work.
    ''' </summary>
    Friend Sub DetermineUpdateTypeForAllChannels()
        '
        If fFirstPartComplete Then
            System.Diagnostics.Debug.Assert(False, "[C6IOSCORE-0088]")
            Exit Sub
        Else
            fFirstPartComplete = True
        End If
        '
        Dim channelsThatReadMultipleValues As New List(Of IOSChannelCore)
        ' Phase 1 runs on every channel before any phase 2, so the list of multi-value readers is
        ' complete when phase 2 receives it.
        For Each channel As IOSChannelCore In mChannels.Values
            channel.DetermineUpdateTypePhase1()
            If channel.UpdateType = IOSChannelCore.ChannelUpdateType.ReadMultipleValuesFromDevice Then
                channelsThatReadMultipleValues.Add(channel)
            End If
        Next
        For Each channel As IOSChannelCore In mChannels.Values
            channel.DetermineUpdateTypePhase2(channelsThatReadMultipleValues)
        Next
    End Sub

    ''' <summary>
    ''' Counts channels per "DeviceID:UpdateType" key and logs one debug line per key, sorted by
    ''' key, then a total. For example, three channels on device 5 that read single values give the
    ''' line "5:ReadSingleValueFromDevice" with a count of 3. The total equals the number of
    ''' channels.
    ''' </summary>
    Friend Sub RaiseMessagesForChannelCounts()
        '
        Dim dctCounts As New SortedDictionary(Of String, Integer)
        Dim totalCount As Integer
        For Each channel As IOSChannelCore In mChannels.Values
            Dim key As String = String.Format("{0}:{1}", channel.DeviceID, channel.UpdateType.ToString)
            Dim iExistingValue As Integer = 0
            ' On a miss, TryGetValue leaves iExistingValue at 0, so the first channel with a key
            ' stores 1.
            dctCounts.TryGetValue(key, iExistingValue)
            dctCounts(key) = iExistingValue + 1
        Next
        '
        totalCount = 0
        ' {0,-37} left-aligns the key in 37 columns and {1,5} right-aligns the count in 5, so
        ' header, rows and total line up.
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "C6IOSCORE-0089", "    " & String.Format("{0,-37} {1,5}", "Device:ReadUpdateType", "Count"))
        For Each kvp As KeyValuePair(Of String, Integer) In dctCounts
            MessageRaising.RaiseMessage(SeverityLevel.Debug, "C6IOSCORE-0090", "    " & String.Format("{0,-37} {1,5}", kvp.Key, kvp.Value))
            totalCount += kvp.Value
        Next
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "C6IOSCORE-0091", "    " & String.Format("{0,-37} {1,5}", "(all)", totalCount))
        '
    End Sub

    Private fSecondPartComplete As Boolean
    ''' <summary>
    ''' Second setup stage, guarded in the same way as the first. It depends on the update types set
    ''' by DetermineUpdateTypeForAllChannels.
    ''' </summary>
    Friend Sub SetupChannelGroups()
        '
        If fSecondPartComplete Then
            System.Diagnostics.Debug.Assert(False, "C6IOSCORE-0092")
            Exit Sub
        Else
            fSecondPartComplete = True
        End If
        '
        Dim groupToAddTo As IOSChannelGroup = Nothing
        For Each channel As IOSChannelCore In mChannels.Values
            Dim thisGroupID As String = channel.ChannelGroupID
            ' Channels with no group ID are never placed in a group.
            If String.IsNullOrEmpty(thisGroupID) Then Continue For
            ' Unfolded, this admits only three update types: UpdateSingleValueFromOtherChannel,
            ' ReadMultipleValuesFromDevice and ReadSingleValueFromDevice. Channels with any other
            ' update type stay ungrouped.
            If Not (channel.UpdateType <> IOSChannelCore.ChannelUpdateType.UpdateSingleValueFromOtherChannel AndAlso _
                channel.UpdateType <> IOSChannelCore.ChannelUpdateType.ReadMultipleValuesFromDevice) OrElse _
                channel.UpdateType = IOSChannelCore.ChannelUpdateType.ReadSingleValueFromDevice Then
                ' The last group used is kept, so consecutive channels with the same group ID skip
                ' the dictionary lookup.
                If groupToAddTo Is Nothing OrElse String.CompareOrdinal(groupToAddTo.GroupID, thisGroupID) <> 0 Then
                    If Not mGroups.TryGetValue(thisGroupID, groupToAddTo) Then
                        ' A new group takes its device ID and refresh rate from the first channel
                        ' seen with that group ID. Later members do not change them.
                        groupToAddTo = New IOSChannelGroup(thisGroupID, mParent, channel.DeviceID, channel.RefreshRate)
                        mGroups.Add(thisGroupID, groupToAddTo)
                    End If
                End If
                groupToAddTo.Channels.Add(channel.ChannelID, channel)
            End If
        Next
        ' This runs after every channel has been placed, so each group decides VMC and HDR usage
        ' from its full membership.
        For Each group As IOSChannelGroup In mGroups.Values
            group.DetermineVMCAndHDRUsageForGroup()
        Next
    End Sub

    Private fThirdPartComplete As Boolean
    ''' <summary>
    ''' Third setup stage. Because groups are created only in SetupChannelGroups, calling this first
    ''' finds no groups and builds no requests, and the guard then blocks any later call.
    ''' </summary>
    Friend Sub SetupRequests()
        '
        If fThirdPartComplete Then
            System.Diagnostics.Debug.Assert(False, "C6IOSCORE-0093")
            Exit Sub
        Else
            fThirdPartComplete = True
        End If
        '
        For Each group As IOSChannelGroup In mGroups.Values
            group.CreateRequest()
        Next
    End Sub

#End Region

#Region " XML-related code "

    ''' <summary>
    ''' Writes one CurrentIO record per selected channel into the caller's writer. A failure on one
    ''' channel is logged and the loop moves on to the next channel.
    ''' </summary>
    Sub GetXmlForUpdatingCurrentIORecords(ByVal xmlwriter As System.Xml.XmlTextWriter, _
                                          ByVal channelSelection As ChannelsToIncludeInCurrentIOXml, _
                                          Optional ByVal channelIDs As IEnumerable(Of Integer) = Nothing)
        '
        If channelSelection = ChannelsToIncludeInCurrentIOXml.OnlyChannelsInList AndAlso channelIDs IsNot Nothing Then
            ' Listed IDs that are not in mChannels are skipped without a message. This branch
            ' leaves change flags untouched.
            For Each channelID As Integer In channelIDs
                Dim channel As IOSChannelCore = Nothing
                If mChannels.TryGetValue(channelID, channel) Then
                    Try
                        channel.WriteXmlForUpdatingCurrentIORecord(xmlwriter)
                    Catch ex As Exception
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0095", _
                            String.Format("Exception occurred while writing CurrentIO XML for channel {0}.", channel.ChannelID), ex)
                    End Try
                End If
            Next
        Else
            ' Any selection other than changed-data falls back to all channels, including
            ' OnlyChannelsInList when channelIDs is Nothing.
            If channelSelection <> ChannelsToIncludeInCurrentIOXml.OnlyChannelsWithChangedData Then
                channelSelection = ChannelsToIncludeInCurrentIOXml.AllChannels
            End If
            For Each channel As IOSChannelCore In mChannels.Values
                ' AndAlso binds tighter than OrElse, so the test reads: all channels, or
                ' changed-data mode with a non-null Value whose flag is set.
                If channelSelection = ChannelsToIncludeInCurrentIOXml.AllChannels OrElse _
                    channelSelection = ChannelsToIncludeInCurrentIOXml.OnlyChannelsWithChangedData AndAlso _
                    channel.Value IsNot Nothing AndAlso channel.Value.DataChangedFlag Then
                    Try
                        channel.WriteXmlForUpdatingCurrentIORecord(xmlwriter)
                        ' The flag is cleared only after a successful write, so a later
                        ' changed-data pass picks up only newer changes. An all-channels pass
                        ' clears it too.
                        channel.Value.ResetDataChangedFlag()
                    Catch ex As Exception
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0094", _
                            String.Format("Exception occurred while writing CurrentIO XML for channel {0}.", channel.ChannelID), ex)
                    End Try
                End If
            Next
        End If
        '
    End Sub

#End Region

#Region " Get Channel Value - Helper functions "

    ''' <summary>
    ''' Strips one leading "C" or "c" and parses the rest as an integer. "C105" and "105" both
    ''' resolve to channel 105, while "CC105" fails to parse and raises C6IOSCORE-0218.
    ''' </summary>
    Public Function GetChannelValue(ByVal channelID As String) As Object
        If String.IsNullOrEmpty(channelID) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0217", String.Format("Cannot find channel {0}. Cannot GetChannelValue.", channelID))
            Return Nothing
        End If
        '
        If channelID.StartsWith("C") OrElse channelID.StartsWith("c") Then
            channelID = channelID.Substring(1)
        End If
        Dim iChannelID As Integer = 0
        If Integer.TryParse(channelID, iChannelID) Then
            Return GetChannelValue(iChannelID)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0218", String.Format("Cannot find channel {0}. Cannot GetChannelValue.", channelID))
            Return Nothing
        End If
    End Function

    Public Function GetChannelValue(ByVal channelID As Integer) As Object
        Dim thisChannel As IOSChannelCore = Nothing
        If mChannels.TryGetValue(channelID, thisChannel) Then
            Dim dataObject As IOSDataClass = thisChannel.Value
            If dataObject Is Nothing Then
                Return Nothing
            Else
                ' Only the first element of the data object's Value is returned.
                Return dataObject.Value(0)
            End If
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0219", String.Format("Cannot find channel {0}. Cannot GetChannelValue.", channelID))
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Follows the same "C"-prefix parsing as the string GetChannelValue, but the result is a
    ''' nullable Decimal.
    ''' </summary>
    Public Function GetChannelValueNumeric(ByVal channelID As String) As Decimal?
        If String.IsNullOrEmpty(channelID) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0254", String.Format("Cannot find channel {0}. Cannot GetChannelValue.", channelID))
            Return Nothing
        End If
        '
        If channelID.StartsWith("C") OrElse channelID.StartsWith("c") Then
            channelID = channelID.Substring(1)
        End If
        Dim iChannelID As Integer = 0
        If Integer.TryParse(channelID, iChannelID) Then
            Return GetChannelValueNumeric(iChannelID)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0255", String.Format("Cannot find channel {0}. Cannot GetChannelValue.", channelID))
            Return Nothing
        End If
    End Function

    Public Function GetChannelValueNumeric(ByVal channelID As Integer) As Decimal?
        Dim thisChannel As IOSChannelCore = Nothing
        If mChannels.TryGetValue(channelID, thisChannel) Then
            ' Conversion to a number is left to the channel. Nothing means either an unknown
            ' channel (which is also logged) or whatever GetNumericValue returns.
            Return thisChannel.GetNumericValue()
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0256", String.Format("Cannot find channel {0}. Cannot GetChannelValue.", channelID))
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Follows the same prefix parsing again and hands off to the integer Boolean overload.
    ''' </summary>
    Public Function GetChannelValueBoolean(ByVal channelID As String) As Boolean?
        If String.IsNullOrEmpty(channelID) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0257", String.Format("Cannot find channel {0}. Cannot GetChannelValue.", channelID))
            Return Nothing
        End If
        '
        If channelID.StartsWith("C") OrElse channelID.StartsWith("c") Then
            channelID = channelID.Substring(1)
        End If
        Dim iChannelID As Integer = 0
        If Integer.TryParse(channelID, iChannelID) Then
            Return GetChannelValueBoolean(iChannelID)
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0258", String.Format("Cannot find channel {0}. Cannot GetChannelValue.", channelID))
            Return Nothing
        End If
    End Function

    Public Function GetChannelValueBoolean(ByVal channelID As Integer) As Boolean?
        Dim thisChannel As IOSChannelCore = Nothing
        If mChannels.TryGetValue(channelID, thisChannel) Then
            ' Conversion to a Boolean is left to the channel.
            Return thisChannel.GetBooleanValue()
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0259", String.Format("Cannot find channel {0}. Cannot GetChannelValue.", channelID))
            Return Nothing
        End If
    End Function

#End Region


End Class
