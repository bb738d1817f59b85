' Coordinates a device I/O engine by tying together one queue manager, a devices manager, a
' channels manager and, when any device needs it, an ASComm manager. A derived class must call
' InitializeQueuesDevicesChannels once, which loads devices and channels and then builds groups,
' requests, watchdogs and clocks in a fixed order. After that it builds read and write requests
' for devices and writes to channels, and ReadAll forces channel groups to read and places one
' marker request per queue to time when the refresh ends. The last marker to complete sets the
' finish time that GetXmlForUpdatingCurrentIORecords reports along with a comms health summary.
' Dispose disables the queues and waits a bounded time for in-progress requests.
Imports Lantarel.C6.Messages
Imports Lantarel.C6.IOS.DataObjects

Public Class IOSMainCore
    Implements IDisposable

    ''' <summary>
    ''' Set once during initialization, before any definitions are loaded, and exposed through
    ''' InitializationTime.
    ''' </summary>
    Private mInitializationTime As Date
    ''' <summary>
    ''' Clock intervals received in the constructor; this class disposes them in Dispose(True).
    ''' </summary>
    Private mIntervals As Lantarel.C6.Clock.ClockIntervals
    ''' <summary>
    ''' Chooses which timeout CreateReadRequest and CreateWriteRequest give to new requests.
    ''' </summary>
    Private mUseDebugTimeoutForQueueRequests As Boolean

    Private mQueueManager As QueueManager
    Private mDevicesManager As IOSDevicesManagerBase
    Private mChannelsManager As IOSChannelsManagerBase
    Private mASCommManager As ASCommManager

#Region "Read all"
    ''' <summary>
    ''' Set when ReadAll starts; reported as the Start element of the IOS6.AllDataRefreshed item.
    ''' </summary>
    Private mRefreshAllData_StartTime As Date?
    ''' <summary>
    ''' Cleared by ReadAll and set only when the last pending marker request completes, so a missing
    ''' value means a refresh is still running or has never finished.
    ''' </summary>
    Private mRefreshAllData_FinishTime As Date?
    ''' <summary>
    ''' Records the option passed to the most recent ReadAll.
    ''' </summary>
    Private mRefreshAllData_Option As ReadAllOption
    ''' <summary>
    ''' Selects which channel groups ReadAll forces to read; AllData and its aliases fall to the
    ''' branch that reads every group.
    ''' </summary>
    Public Enum ReadAllOption
        AllData
        NonHDR
        RealtimeVMC
        HDRCals
        HDREmissionsData
        HDRAll
        ''' <summary>
        ''' ioNone and ioEraseHours share AllData's value, so ReadAll treats them exactly like
        ''' AllData.
        ''' </summary>
        ioNone = AllData
        ioEraseHours = AllData
    End Enum
#End Region

    ''' <summary>
    ''' Refresh requests still being worked; finished ones are pruned and disposed each time a new
    ''' one is added.
    ''' </summary>
    Private mChannelListRefreshRequests As New List(Of ChannelListRefreshRequestCore)

    ''' <summary>
    ''' One marker request per queue from the current ReadAll; when the list empties, the refresh is
    ''' complete.
    ''' </summary>
    Private mReadAllPendingMarkerRequests As New List(Of IRequest)
    ''' <summary>
    ''' Reported through the ByRef argument of GetXmlForUpdatingCurrentIORecords; the alias members
    ''' share values with the three base states.
    ''' </summary>
    Protected Enum IOSSummaryHealthEnum
        NotHealthy = 0
        WaitingForInitialReads = 1
        Healthy = 2
        AllCommsOK = Healthy
        InitialValueAwaitingReads = WaitingForInitialReads
        Unknown = NotHealthy
    End Enum

    ''' <summary>
    ''' Stores the intervals only; the managers stay Nothing until InitializeQueuesDevicesChannels
    ''' runs.
    ''' </summary>
    Public Sub New(ByVal intervals As Lantarel.C6.Clock.ClockIntervals)
        mIntervals = intervals
    End Sub

    ''' <summary>
    ''' Builds the engine in order: queue manager first, then devices (which may need ASComm), then
    ''' channels, then groups and requests, and finally watchdogs and clocks that rely on those
    ''' requests.
    ''' </summary>
    Protected Sub InitializeQueuesDevicesChannels(ByVal devicesManager As IOSDevicesManagerBase, ByVal channelsManager As IOSChannelsManagerBase)
        ' A Static local in an instance method is kept per instance, so the guard allows one
        ' initialization per object.
        Static initialized As Boolean

        If initialized Then
            Throw New InvalidOperationException("Cannot initialize instance more than once. [C6IOSCORE-0023]")
        End If
        initialized = True

        mInitializationTime = ZZDateMethods.NowLocal()

        ' Created before any device or channel loads, so the requests set up later have queues to
        ' go to.
        mQueueManager = New QueueManager(Me)

        'Devices...
        RaiseMessage(SeverityLevel.INFO_TRACE_DETAIL, "C6IOSCORE-0024", "Loading devices...")
        mDevicesManager = devicesManager
        mDevicesManager.LoadDefinitions()
        ' Must follow LoadDefinitions, because it checks the loaded devices for one that uses
        ' ASComm.
        SetupASCommManagerIfNecessary()

        'Channels
        RaiseMessage(SeverityLevel.INFO_TRACE_DETAIL, "C6IOSCORE-0025", "Loading channels...")
        mChannelsManager = channelsManager
        mChannelsManager.LoadDefinitions()

        'Setup channel updating
        RaiseMessage(SeverityLevel.INFO_TRACE_DETAIL, "C6IOSCORE-0026", "Initializing channel state...")
        mChannelsManager.DetermineUpdateTypeForAllChannels()
        mChannelsManager.RaiseMessagesForChannelCounts()

        'Setup channel groups
        RaiseMessage(SeverityLevel.INFO_TRACE_DETAIL, "C6IOSCORE-0027", "Setting up channel groups...")
        mChannelsManager.SetupChannelGroups()

        'Setup channel queue requests. (Device and queues must exist before this step.)
        RaiseMessage(SeverityLevel.INFO_TRACE_DETAIL, "C6IOSCORE-0028", "Creating channel read requests...")
        mChannelsManager.SetupRequests()

        'Now that channel requests have been created, turn on watchdog monitoring of devices. 
        RaiseMessage(SeverityLevel.INFO_TRACE_DETAIL, "C6IOSCORE-0029", "Setting up watchdogs...")
        mDevicesManager.SetupWatchdogs()

        'Set up device clocks that have a polling configuration.
        RaiseMessage(SeverityLevel.INFO_TRACE_DETAIL, "C6IOSCORE-0226", "Setting up device clocks...")
        mDevicesManager.SetupClocks()

    End Sub

    ''' <summary>
    ''' Creates the ASComm manager only if a loaded device uses ASComm; once the manager exists,
    ''' later calls return at once.
    ''' </summary>
    Friend Sub SetupASCommManagerIfNecessary()
        Dim commManagerRequired As Boolean = False
        If mASCommManager IsNot Nothing Then
            Exit Sub
        End If

        RaiseMessage(SeverityLevel.INFO_TRACE_DETAIL, "C6IOSCORE-0030", "Setting up ASComm...")

        'Setup ASCommManager, but only if devices that use ASComm are defined.
        For Each iosDeviceCore As IOSDeviceCore In Me.mDevicesManager.Devices.Values
            If iosDeviceCore.UsesASComm Then
                commManagerRequired = True
                Exit For
            End If
        Next

        If Not commManagerRequired Then
            Exit Sub
        End If

        'If we get to here the ASComm stuff is needed.
        mASCommManager = New ASCommManager(Me)
        mASCommManager.Setup()

    End Sub

#Region "Access to main pieces of engine"
    ''' <summary>
    ''' Returns Nothing when no device uses ASComm or before initialization.
    ''' </summary>
    Public ReadOnly Property ASCommManager() As ASCommManager
        <DebuggerStepThrough()> _
        Get
            If mASCommManager IsNot Nothing Then
                Return mASCommManager
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property QueuesManager() As QueueManager
        <DebuggerStepThrough()> _
        Get
            Return mQueueManager
        End Get
    End Property

    Public ReadOnly Property DevicesManager() As IOSDevicesManagerBase
        <DebuggerStepThrough()> _
        Get
            Return mDevicesManager
        End Get
    End Property

    Public ReadOnly Property ChannelsManager() As IOSChannelsManagerBase
        <DebuggerStepThrough()> _
        Get
            Return mChannelsManager
        End Get
    End Property
#End Region

    Public ReadOnly Property InitializationTime() As Date
        <DebuggerStepThrough()> _
        Get
            Return mInitializationTime
        End Get
    End Property

    ''' <summary>
    ''' Disposed and set to Nothing by Dispose(True).
    ''' </summary>
    Protected Friend ReadOnly Property Intervals() As Lantarel.C6.Clock.ClockIntervals
        <DebuggerStepThrough()> _
        Get
            Return mIntervals
        End Get
    End Property

#Region "MultipleRequestsProperties"
    ''' <summary>
    ''' The setter logs and assigns only when the value really changes; only requests created after
    ''' a change get the new timeout.
    ''' </summary>
    Public Property UseDebugTimeoutForQueueRequests() As Boolean
        Get
            Return mUseDebugTimeoutForQueueRequests
        End Get
        Set(ByVal value As Boolean)
            ' Xor is True only when the stored and new values differ, so setting the same value
            ' twice logs once.
            If mUseDebugTimeoutForQueueRequests Xor value Then
                RaiseMessage(SeverityLevel.CODE_ERROR, "C6IOSCORE-0189-C", String.Format("UseDebugTimeoutForQueueRequests={0}", value))
                mUseDebugTimeoutForQueueRequests = value
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Returns Nothing when the device ID is unknown or no item can be set up; otherwise it returns
    ''' a request holding only the items that got a vendor item.
    ''' </summary>
    Protected Friend Function CreateReadRequest(ByVal requestor As String, ByVal isForHDR As Boolean, ByVal deviceID As Integer, ByVal items As IList(Of IRequestItem)) As IRequest
        Dim iosDeviceCore As IOSDeviceCore = Nothing
        Dim requestType As RequestActionType
        Dim finalItems As IList(Of IRequestItem)

        If Not Me.mDevicesManager.Devices.TryGetValue(deviceID, iosDeviceCore) Then
            RaiseMessage(SeverityLevel.INFO_TRACE_GENERAL, "C6IOSCORE-0031", String.Format("Cannot create request. Cannot find device '{0}'.", deviceID))
            Return Nothing
        End If

        ' Order matters: HDR wins over everything; otherwise more than one item, a hardware
        ' quantity above 1, or a UDT data type each make it ReadMulti, and a single plain item
        ' stays Read.
        requestType = RequestActionType.Read
        If isForHDR Then
            requestType = RequestActionType.ReadHDR
        ElseIf items.Count > 1 Then
            requestType = RequestActionType.ReadMulti
        ElseIf items(0).HWQty > 1 Then
            requestType = RequestActionType.ReadMulti
        ElseIf HardwareDataTypeFunctions.IsHardwareDataTypeIDaUDT(items(0).HWDataType) Then
            requestType = RequestActionType.ReadMulti
        End If

        ' Each accepted item and its ASComm item point at each other through Tag and
        ' CommVendorTag, so either side can find the other when results come back.
        If iosDeviceCore.UsesASComm Then
            'Setup request items...
            finalItems = items
            Dim finalItemsList As New List(Of IRequestItem)
            Dim okItem As Boolean
            For Each i As IRequestItem In items
                okItem = True

                Dim asCommItem As AutomatedSolutions.Win.Comm.Item = mASCommManager.CreateASCommItem(iosDeviceCore, i)
                If asCommItem IsNot Nothing Then
                    asCommItem.Tag = i
                    i.CommVendorTag = asCommItem
                Else
                    okItem = False
                End If

                If okItem Then
                    finalItemsList.Add(i)
                End If
            Next
            ' Failed items are dropped rather than failing the request; for example, 3 items with
            ' 1 failure give a request with 2 items and a trace message.
            If finalItemsList.Count < items.Count Then
                RaiseMessage(SeverityLevel.INFO_TRACE_GENERAL, "C6IOSCORE-0032", String.Format("Some items could not be setup for request '{0}'.", requestor))
                finalItems = finalItemsList
            End If

            'Quit if no valid items.
            If finalItems.Count = 0 Then
                RaiseMessage(SeverityLevel.INFO_TRACE_GENERAL, "C6IOSCORE-0033", String.Format("Cannot create request for '{0}'. Cannot setup request items.", requestor))
                Return Nothing
            End If
        Else
            Debug.Assert(False, "[C6IOSCORE-0034] Not implemented; cannot create read request")
            Return Nothing
        End If

        ' Debug mode swaps the default timeout for IOSRequest.DebuggingTimeout.
        Dim timeoutValue As Integer = IOSRequest.DefaultTimeout
        If Me.UseDebugTimeoutForQueueRequests Then
            timeoutValue = IOSRequest.DebuggingTimeout
        End If
        Return New IOSRequest(requestor, deviceID, requestType, timeoutValue, finalItems)

    End Function

    ''' <summary>
    ''' Unlike CreateReadRequest, one item that cannot get an ASComm item makes the whole write
    ''' return Nothing.
    ''' </summary>
    Protected Friend Function CreateWriteRequest(ByVal requestor As String, ByVal deviceID As Integer, ByVal items As IEnumerable(Of IRequestItem)) As IRequest
        Dim iosDeviceCore As IOSDeviceCore = Nothing
        Dim requestType As RequestActionType

        If Not Me.mDevicesManager.Devices.TryGetValue(deviceID, iosDeviceCore) Then
            RaiseMessage(SeverityLevel.INFO_TRACE_GENERAL, "C6IOSCORE-0035", String.Format("Cannot create request. Cannot find device '{0}'.", deviceID))
            Return Nothing
        End If

        requestType = RequestActionType.Write

        If iosDeviceCore.UsesASComm Then
            For Each i As IRequestItem In items
                Dim asCommItem As AutomatedSolutions.Win.Comm.Item = mASCommManager.CreateASCommItem(iosDeviceCore, i)
                ' Items handled before the failing one keep the CommVendorTag already set on them.
                If asCommItem Is Nothing Then
                    Return Nothing
                End If
                asCommItem.Tag = i
                i.CommVendorTag = asCommItem
            Next
        Else
            Debug.Assert(False, "[C6IOSCORE-0036] Not implemented; cannot create write request")
            Return Nothing
        End If

        Dim timeoutValue As Integer = IOSRequest.DefaultTimeout
        If Me.UseDebugTimeoutForQueueRequests Then
            timeoutValue = IOSRequest.DebuggingTimeout
        End If
        ' The request takes the caller's items as passed, since none are filtered out.
        Return New IOSRequest(requestor, deviceID, requestType, timeoutValue, items)

    End Function

    ''' <summary>
    ''' Returns False when the channel ID is unknown or the write throws; otherwise it returns
    ''' whatever the channel's Write returns.
    ''' </summary>
    Public Function WriteToChannel(ByVal requestor As String, ByVal channelID As Integer, ByVal value As String, Optional ByVal clearChannelData As Boolean = False) As Boolean
        Try
            Dim channel As IOSChannelCore = Nothing
            If Not mChannelsManager.Channels.TryGetValue(channelID, channel) Then
                RaiseMessage(SeverityLevel.CODE_ERROR, "C6IOSCORE-0037", String.Format("Cannot find channel '{0}'. Cannot write value '{1}' to channel.", channelID, value))
                Return False
            End If
            Return channel.Write(requestor, value, clearChannelData)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.CODE_ERROR, "C6IOSCORE-0206", String.Format("Cannot write '{1}' to channel '{0}'. Exception occurred.", channelID, value), ex)
            Return False
        End Try

    End Function

#Region "ReadAll"

    ''' <summary>
    ''' Writes the engine status items and then the channels' XML into one memory stream and returns
    ''' it as text; a call with no channel IDs adds the status items and records the largest output
    ''' size seen.
    ''' </summary>
    Protected Function GetXmlForUpdatingCurrentIORecords(ByVal channelSelection As IOSChannelsManagerBase.ChannelsToIncludeInCurrentIOXml, _
                                                        Optional ByVal channelIDs As IEnumerable(Of Integer) = Nothing, _
                                                        Optional ByVal moreCurrentIOToWrite As IList(Of CurrentIOToWrite) = Nothing, _
                                                        Optional ByRef allCommsOkHealthStatus As IOSSummaryHealthEnum = IOSSummaryHealthEnum.NotHealthy _
                                                        ) As String
        ' Starts at 0 and is kept per instance between calls; it only grows.
        Static maxXmlStreamSize As Integer
        Dim ms As IO.MemoryStream
        Dim tw As IO.StreamWriter
        Dim xmw As System.Xml.XmlTextWriter
        Dim nowTime As Date
        Dim xmlStreamSize As Integer 'Use 325000 to test size increases

        ' Floor of 50000, so the first full call allocates 55000 bytes.
        If maxXmlStreamSize < 50000 Then
            maxXmlStreamSize = 50000
        End If
        ' Ten percent headroom over the largest earlier full output; 50000 gives 55000, and a
        ' later 80000-byte output makes the next buffer 88000. The stream still grows if this is
        ' too small.
        xmlStreamSize = maxXmlStreamSize * 1.1
        ' Calls for selected channels use a fixed initial size and neither write the status items
        ' nor update the stored maximum.
        If channelIDs IsNot Nothing Then
            xmlStreamSize = 325000
        End If
        ms = New IO.MemoryStream(xmlStreamSize)
        tw = New IO.StreamWriter(ms)
        xmw = New Xml.XmlTextWriter(tw)

        If channelIDs Is Nothing Then
            nowTime = ZZDateMethods.NowLocal()
            ' One comm fault makes it NotHealthy and stops the scan; a device still waiting for
            ' its first read makes it WaitingForInitialReads unless a later device has a comm
            ' fault.
            Dim allCommsOk As Boolean = True
            allCommsOkHealthStatus = IOSSummaryHealthEnum.Healthy
            For Each dc In mDevicesManager.Devices.Values
                If dc.WatchdogStatusIsCommFault Then
                    allCommsOk = False
                    allCommsOkHealthStatus = IOSSummaryHealthEnum.NotHealthy
                    Exit For
                ElseIf dc.WatchdogState = WatchdogState.UnknownWaitingForFirstRead Then
                    allCommsOkHealthStatus = IOSSummaryHealthEnum.WaitingForInitialReads
                End If
            Next
            ' CDec(True) is -1 in VB, so Math.Abs gives "1" for all comms OK and "0" otherwise.
            CurrentIOXmlMethods.WriteOneItem(xmw, "IOS6.AllCommsOk", nowTime, Math.Abs(CDec(allCommsOk)).ToString, Nothing)

            'ReadAll status
            Dim xVal As String = Nothing
            Dim xmlTextStream As New System.Text.StringBuilder
            ' Each time is written as a child element, or as an empty element when it has no
            ' value.
            If Not mRefreshAllData_StartTime.HasValue Then
                xmlTextStream.Append("<Start />")
            Else
                xmlTextStream.Append("<Start>")
                xmlTextStream.Append(mRefreshAllData_StartTime.GetValueOrDefault().ToString("yyyy-MM-dd HH:mm:ss"))
                xmlTextStream.Append("</Start>")
            End If
            If Not mRefreshAllData_FinishTime.HasValue Then
                xmlTextStream.Append("<Finish />")
            Else
                xmlTextStream.Append("<Finish>")
                xmlTextStream.Append(mRefreshAllData_FinishTime.GetValueOrDefault().ToString("yyyy-MM-dd HH:mm:ss"))
                xmlTextStream.Append("</Finish>")

                ' The numeric value is seconds from the fixed epoch literal to the finish time; a
                ' finish one minute after that epoch gives 60. While a ReadAll is running, xVal
                ' stays Nothing.
                xVal = DateDiff(DateInterval.Second, #1/1/2000#, mRefreshAllData_FinishTime.GetValueOrDefault()).ToString
            End If
            CurrentIOXmlMethods.WriteOneItem(xmw, "IOS6.AllDataRefreshed", nowTime, xVal, xmlTextStream.ToString)

            If moreCurrentIOToWrite IsNot Nothing Then
                For Each cio As CurrentIOToWrite In moreCurrentIOToWrite
                    CurrentIOXmlMethods.WriteOneItem(xmw, cio.IOID, nowTime, cio.NValue, cio.XValue)
                Next
            End If
        End If

        ' The channels manager writes its records into the same writer, after the status items.
        mChannelsManager.GetXmlForUpdatingCurrentIORecords(xmw, channelSelection, channelIDs)

        If channelIDs Is Nothing Then
            ' ms.Length is a Long, so the bound check keeps the stored maximum within Integer
            ' range.
            If maxXmlStreamSize < ms.Length AndAlso ms.Length < Integer.MaxValue Then
                maxXmlStreamSize = ms.Length
            End If
        End If

        ' The StreamWriter buffers, so it must be flushed before rewinding the stream, or the
        ' reader would miss the tail.
        tw.Flush()
        ms.Position = 0

        Dim sr As New IO.StreamReader(ms)
        Return sr.ReadToEnd()

    End Function
    ''' <summary>
    ''' Writes only the IOS6.AllCommsOk item with the current time and no value arguments, using the
    ''' same write, flush, rewind and read steps as the full status XML.
    ''' </summary>
    Protected Function GetXmlForClearingAllCommsOkCurrentIORecord() As String
        Dim ms As New IO.MemoryStream(100) 'Use 100 to test size increases
        Dim tw As New IO.StreamWriter(ms)
        Dim xmw As New System.Xml.XmlTextWriter(tw)
        Dim nowTime As Date = ZZDateMethods.NowLocal()

        CurrentIOXmlMethods.WriteOneItem(xmw, "IOS6.AllCommsOk", nowTime)

        tw.Flush()
        ms.Position = 0

        Dim sr As New IO.StreamReader(ms)
        Return sr.ReadToEnd()

    End Function

    ''' <summary>
    ''' Starts a refresh and returns without waiting; completion is marked later by
    ''' ReadAllMarkerRequestComplete.
    ''' </summary>
    Public Sub ReadAll(ByVal requestor As String, ByVal dataToRead As ReadAllOption)

        Try
            'Append dataToRead option to requestor to help determine requestor.
            requestor = String.Format("{0} [{1}]", requestor, dataToRead.ToString)
            RaiseMessage(SeverityLevel.INFO_TRACE_NORMAL, "C6IOSCORE-0042", String.Format("ReadAll starting; Requestor='{0}'", requestor))
            ' Drops the markers of any earlier ReadAll from the list, so only this run's markers
            ' count toward completion.
            mReadAllPendingMarkerRequests.Clear()

            'Setup data...
            mRefreshAllData_Option = dataToRead
            mRefreshAllData_StartTime = ZZDateMethods.NowLocal()
            ' Clearing the finish time makes the status XML show an empty Finish element while
            ' this refresh runs.
            mRefreshAllData_FinishTime = Nothing

            'Force reading with channel groups...
            For Each iosChannelGroup As IOSChannelGroup In mChannelsManager.Groups.Values
                ' HDRUsage is a flag set: NonHDR reads groups with no HDR use, HDRAll reads groups
                ' with any HDR use, and the Cal and emissions options test their own bits.
                Select Case dataToRead
                    Case ReadAllOption.NonHDR
                        If iosChannelGroup.HDRUsage = ChannelHDRUsageType.None Then
                            iosChannelGroup.Read()
                        End If
                    Case ReadAllOption.RealtimeVMC
                        If iosChannelGroup.IsForRealtimeVMC Then
                            iosChannelGroup.Read()
                        End If
                    Case ReadAllOption.HDRCals
                        If (iosChannelGroup.HDRUsage And ChannelHDRUsageType.CalHDR) <> 0 Then
                            iosChannelGroup.Read()
                        End If
                    Case ReadAllOption.HDREmissionsData
                        ' A group matches if it has either the Julian or the VMC HDR bit.
                        If (iosChannelGroup.HDRUsage And (ChannelHDRUsageType.JulianHDR Or ChannelHDRUsageType.VMCHDR)) <> 0 Then
                            iosChannelGroup.Read()
                        End If
                    Case ReadAllOption.HDRAll
                        If Not iosChannelGroup.HDRUsage = ChannelHDRUsageType.None Then
                            iosChannelGroup.Read()
                        End If
                    ' Reached by AllData and its aliases, so every group reads.
                    Case Else
                        iosChannelGroup.Read()
                End Select
            Next

            'Now setup marker requests for all queues so we know when readall is complete...
            For Each q As IQueue In mQueueManager.Queues
                ' Markers are created after all group reads have been issued, one per queue, each
                ' named with the tagged requestor.
                Dim markerRequest As IRequest = DirectCast(q, IQueueInternal).CreateMarkerRequest(requestor)
                mReadAllPendingMarkerRequests.Add(markerRequest)
                AddHandler markerRequest.Complete, AddressOf ReadAllMarkerRequestComplete
                'MarkerRequests will raise the queue's requestor messages when completed.
            Next

        Catch ex As Exception
            RaiseMessage(SeverityLevel.CODE_ERROR, "C6IOSCORE-0043", "ReadAll failed. Could not force channel groups to read.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Counts down ReadAll's markers; when the list empties, it stamps the refresh finish time.
    ''' </summary>
    Private Sub ReadAllMarkerRequestComplete(ByVal sender As Object, ByVal e As Lantarel.C6.IOS.Engine.IOCore.RequestCompleteEventArgs)
        Try
            Dim markerRequest As IRequest = DirectCast(sender, IRequest)
            RaiseMessage(SeverityLevel.INFO_TRACE_NORMAL, "C6IOSCORE-0044", String.Format("ReadAll complete for queue '{0}'; Requestor='{1}'", markerRequest.QueueName, markerRequest.Requestor))
            ' Detaching the handler lets the completed marker go without keeping a link back to
            ' this engine.
            RemoveHandler markerRequest.Complete, AddressOf ReadAllMarkerRequestComplete
            mReadAllPendingMarkerRequests.Remove(markerRequest)
            ' Only the last marker to finish sets the finish time, so with three queues the time
            ' is set on the third completion.
            If mReadAllPendingMarkerRequests.Count = 0 Then
                mRefreshAllData_FinishTime = ZZDateMethods.NowLocal()
                RaiseMessage(SeverityLevel.INFO_TRACE_NORMAL, "C6IOSCORE-0045", String.Format("ReadAll complete; Requestor='{0}'", markerRequest.Requestor))
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.CODE_ERROR, "C6IOSCORE-0046", "ReadAllMarkerRequestComplete failed.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps a channel list and client request ID in a new refresh request; returns False if
    ''' building or registering it throws.
    ''' </summary>
    Private Function RefreshSelectedChannels(ByVal channelList As String, ByVal clientRequestID As String) As Boolean

        Try

            Return RefreshSelectedChannels(New ChannelListRefreshRequestCore(Me, channelList, clientRequestID))

        Catch ex As Exception
            RaiseMessage(SeverityLevel.CODE_ERROR, "C6IOSCORE-0047", "RefreshSelectedChannels failed.", ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Returns True only when the request is kept; a request whose state is DoneSetupFault is not
    ''' added.
    ''' </summary>
    Protected Function RefreshSelectedChannels(ByVal clrr As ChannelListRefreshRequestCore) As Boolean

        Try

            ' Finished requests are removed before the new one is added, so the list does not keep
            ' completed work.
            DeleteCompletedChannelListRefreshRequests()

            If clrr.State <> ChannelListRefreshRequestCore.ChannelListRefreshRequestState.DoneSetupFault Then
                mChannelListRefreshRequests.Add(clrr)
                Return True
            End If

        Catch ex As Exception
            RaiseMessage(SeverityLevel.CODE_ERROR, "C6IOSCORE-0048", "RefreshSelectedChannels failed.", ex)
        End Try

        Return False

    End Function

#End Region

    ''' <summary>
    ''' Removes and disposes each refresh request in a success, failure or setup-fault state.
    ''' </summary>
    Private Sub DeleteCompletedChannelListRefreshRequests()
        Dim oldClrrs As New List(Of ChannelListRefreshRequestCore)
        ' Matches are gathered into a second list first, because removing from a list inside its
        ' own For Each throws.
        For Each clrr As ChannelListRefreshRequestCore In mChannelListRefreshRequests
            With clrr
                If .State = ChannelListRefreshRequestCore.ChannelListRefreshRequestState.DoneFailure OrElse _
                   .State = ChannelListRefreshRequestCore.ChannelListRefreshRequestState.DoneSuccess OrElse _
                   .State = ChannelListRefreshRequestCore.ChannelListRefreshRequestState.DoneSetupFault Then
                    'Load items to be deleted in list for removal later
                    oldClrrs.Add(clrr)
                End If
            End With
        Next
        'Delete completed items...
        For Each clrr In oldClrrs
            mChannelListRefreshRequests.Remove(clrr)
            clrr.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' With disposing True, it disables every queue, cancels their unstarted requests, waits for
    ''' in-progress ones, and disposes the intervals.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Dim waitCycles As Integer
                Dim pendingRequests As Integer
                ' Each queue is disabled and cleared in its own Try, so one failing queue does not
                ' stop the rest.
                If mQueueManager IsNot Nothing Then
                    For Each q As IQueue In mQueueManager.Queues
                        Try
                            RaiseMessage(SeverityLevel.INFO_TRACE_GENERAL, "C6IOSCORE-0264", String.Format("Cancelling unstarted requests for queue '{0}'.", q.QueueName))
                            With DirectCast(q, IQueueInternal)
                                .Disable()
                                .CancelAllUnstartedRequests()
                            End With
                        Catch ex As Exception
                            RaiseMessage(SeverityLevel.CODE_ERROR, "C6IOSCORE-0265", "Cannot CancelAllUnstartedRequests for queue", ex)
                        End Try
                    Next

                    'Wait for all pending requests to finish
                    waitCycles = 0
                    ' Waits up to 51 sleeps of 100 ms, about 5.1 seconds, before giving up.
                    Do
                        pendingRequests = 0
                        For Each q As IQueue In mQueueManager.Queues
                            ' Nonzero PendingCount counts as True, so this counts queues with
                            ' pending work, not requests.
                            If q.PendingCount Then pendingRequests += 1
                        Next
                        If pendingRequests Then
                            RaiseMessage(SeverityLevel.INFO_TRACE_NORMAL, "C6IOSCORE-0223", String.Format("Waiting for in-progress requests to complete for {0} queues...", pendingRequests))
                            ' waitCycles reaches 51 after the 51st sleep, so the next pass with
                            ' work still pending exits here.
                            If waitCycles > 50 Then
                                RaiseMessage(SeverityLevel.INFO_TRACE_NORMAL, "C6IOSCORE-0224", String.Format("Timed out waiting for in-progress requests to complete for {0} queues.", pendingRequests))
                                Exit Do
                            End If
                            waitCycles += 1
                            System.Threading.Thread.Sleep(100)
                        End If
                    Loop While pendingRequests

                    ' Logged every time, including when the count is 0, followed by a dump of the
                    ' queue state.
                    RaiseMessage(SeverityLevel.INFO_TRACE_NORMAL, "C6IOSCORE-0225", String.Format("{0} queues still have pending requests.", pendingRequests))
                    mQueueManager.WriteQueueInfoToLog()

                End If

                If mIntervals IsNot Nothing Then
                    mIntervals.Dispose()
                    mIntervals = Nothing
                End If

            End If

        End If
        ' Set outside the disposing branch, so a call with False also marks the object disposed.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' Suppressing finalization is paired with the full cleanup done by Dispose(True).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls
#End Region

End Class
