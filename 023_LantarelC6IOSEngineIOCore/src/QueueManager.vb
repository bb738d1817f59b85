' Routes each request to a queue that serves its device and action type, creating device queues on
' demand. AddRequest first switches requests for devices in simulation mode to simulate actions.
' GetQueueForRequest then searches mQueues and asks CreateNewQueues once to add queues when
' nothing matches. After that it falls back to a queue with the same driver name and target path,
' and finally to the fault queue. The same list drives per-device cancellation, counter resets and
' the summary table written to the log.
#Region " Imports "

Imports Lantarel.C6
Imports Lantarel.C6.Messages

#End Region

Public Class QueueManager

#Region " Constructor "

    Private mParent As IOSMainCore
    Private mQueues As List(Of IQueue)
    ''' <summary>
    ''' Created first and kept in mQueues, so it is listed, reset and logged with the others. It
    ''' receives requests that no other queue can take.
    ''' </summary>
    Private mFaultQueue As IQueue

    <System.Diagnostics.DebuggerStepThrough()> _
    Friend Sub New(ByVal parent As IOSMainCore)
        mParent = parent
        mQueues = New List(Of IQueue)
        mFaultQueue = New FaultQueue(parent, "FAULTQUEUE")
        mQueues.Add(mFaultQueue)
    End Sub

#End Region

#Region " Public methods/properties "

    Public ReadOnly Property Queues() As IQueue()
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mQueues.ToArray
        End Get
    End Property

    Public Sub AddRequest(ByVal request As IRequest)
        Try
            ' The assert acts only in debug builds; otherwise a Nothing request is silently
            ' ignored.
            Diagnostics.Debug.Assert(request IsNot Nothing, "[C6IOSCORE-0066] Request is Nothing")
            If request Is Nothing Then Exit Sub

            ' Simulation
            CheckRequestForDeviceInSimulationMode(request)

            ' Get req'd queue and add request
            Dim queue As IQueueInternal = GetQueueForRequest(request)
            ' GetQueueForRequest ends with the fault queue as its last resort, so this branch is a
            ' guard.
            If queue Is Nothing Then
                Diagnostics.Debug.Assert(False, "[C6IOSCORE-0067]")
                Exit Sub
            End If
            queue.Add(request)
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0068", _
                    "Cannot add request.", ex)
        End Try

    End Sub

    Public Sub AddRequest(ByVal requests As IEnumerable(Of IRequest))
        ' Each element is cast to IOSRequest, so the sequence must contain only that type.
        ' Failures while adding one request are caught inside the single-request overload, so the
        ' rest are still added.
        For Each request As IOSRequest In requests
            AddRequest(request)
        Next
    End Sub

    Private Sub CheckRequestForDeviceInSimulationMode(ByVal request As IRequest)
        Try
            Dim device As IOSDeviceCore = Nothing
            ' A device that is not known leaves the request unchanged. The switch happens before
            ' queue lookup, so simulated requests are routed by their simulate action type.
            If mParent.DevicesManager.Devices.TryGetValue(request.DeviceID, device) Then
                If device.SimulateValues Then
                    DirectCast(request, IRequestInternal).ChangeActionTypeToSimulate()
                End If
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0069", _
                    "Cannot cancel queue requests.", ex)
        End Try
    End Sub

    Friend Sub CancelRequests(ByVal deviceID As Integer)
        Try
            For Each q As IQueue In mQueues
                ' Only queues that list the device are asked to cancel.
                If q.DeviceIDs.Contains(deviceID) Then
                    DirectCast(q, IQueueInternal).CancelRequests(deviceID)
                End If
            Next
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0071", _
                    "Cannot cancel queue requests.", ex)
        End Try
    End Sub

    Public Sub ResetCounters()
        Try
            For Each q As IQueue In mQueues
                q.ResetCounters()
            Next
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0263", _
                    "Cannot cancel reset queue counters.", ex)
        End Try
    End Sub


#Region " Write queue info to log "

    Public Sub WriteQueueInfoToLog()
        ' The queue name is left-aligned in 28 characters and the counts are right-aligned,
        ' matching the header row below.
        Dim fmt As String = "{0,-28} {1,9} {2,9} {3,9} {4,9} {5,9} {6,11}"
        Try
            RaiseMessage(SeverityLevel.Summary, String.Empty, "===== Queue Info =========================================================================")
            RaiseMessage(SeverityLevel.Summary, String.Empty, String.Format(fmt, New Object() {"QUEUE", "IOSUCCESS", "IOFAILURE", "OTHER", "SIM", "PENDING", "PENDINGPEAK"}))
            For Each q As IQueue In mQueues
                RaiseMessage(SeverityLevel.Summary, String.Empty, String.Format(fmt, New Object() {q.QueueName, q.CompleteCountIOSuccessCount, _
                        q.CompleteCountIOFailure, q.CompleteCountOtherCount, q.CompleteCountSimulatedCount, _
                         q.PendingCount, q.PendingCountPeak}))
            Next
            RaiseMessage(SeverityLevel.Summary, String.Empty, "==========================================================================================")
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0070", _
                    "Cannot write queue info to log.", ex)
        End Try
    End Sub

#End Region

#End Region

#Region " Private methods/properties "

    ''' <summary>
    ''' Searches for a queue that serves both the device and the action type. CreateNewQueues is
    ''' tried at most once. If it returns True the search repeats, and a second miss exits because
    ''' queuesCreated is already True.
    ''' </summary>
    Private Function GetQueueForRequest(ByVal request As IRequest) As IQueue

        Dim queuesCreated As Boolean = False
        Do
            For Each q As IQueue In mQueues
                If q.DeviceIDs.Contains(request.DeviceID) _
                        AndAlso q.SupportedActionTypes.Contains(request.ActionType) Then
                    Return q
                End If
            Next
            If Not queuesCreated AndAlso CreateNewQueues(request.DeviceID, request.ActionType) Then
                ' iterate again since we created some queues
                queuesCreated = True
            Else
                Exit Do
            End If
        Loop While queuesCreated

        ' Cannot find or create a queue. Put request in fault queue.
        Dim d As IOSDeviceCore = Nothing
        ' Requests for unknown devices go straight to the fault queue.
        If Not mParent.DevicesManager.Devices.TryGetValue(request.DeviceID, d) Then
            Return mFaultQueue
        End If

        ' ... see if drivername/queuetargetpath matches any other device...
        For Each q As IQueue In mQueues
            ' Names are compared case-insensitively. The first queue in list order whose driver
            ' and target path match adopts the device, whatever action types it supports, so later
            ' requests for this device can match in the first search.
            If String.Compare(q.DriverName, d.DriverName, True) = 0 _
                    AndAlso String.Compare(q.TargetPath, d.QueueTargetPath, True) = 0 Then
                DirectCast(q, QueueBase).AddDevice(d.DeviceID)
                Return q
            End If
        Next

        ' Return FaultQueue
        Return mFaultQueue

    End Function

    ''' <summary>
    ''' For the two ASComm drivers, a simulate action adds one SimulationQueue, and any other action
    ''' adds three ASCommQueues: Read/ReadMulti, Write and ReadHDR. Queue names pad the ID to two
    ''' digits, so device 7 gives "Device07:Read". Returns True for any known device on those
    ''' drivers, even if its queues already exist; other drivers and unknown devices return False.
    ''' </summary>
    Private Function CreateNewQueues(ByVal deviceID As Integer, ByVal actionType As RequestActionType) As Boolean
        ' If we can create some queues we'll return True (and need the caller to search
        '  the list again to find the new queues)
        Dim d As IOSDeviceCore = Nothing
        If mParent.DevicesManager.Devices.TryGetValue(deviceID, d) Then
            Select Case d.DriverName
                Case "ASABTCP", "ASGESRTP"
                    Select Case actionType
                        Case RequestActionType.SimulateRead, RequestActionType.SimulateReadMulti, RequestActionType.SimulateReadHDR, RequestActionType.SimulateWrite
                            mQueues.Add( _
                                        New SimulationQueue(mParent, String.Format("Device{0:00}:Simulate", deviceID), deviceID))
                        Case Else
                            mQueues.Add( _
                                    New ASCommQueue(mParent, String.Format("Device{0:00}:Read", deviceID), deviceID, New RequestActionType() {RequestActionType.Read, RequestActionType.ReadMulti}, _
                                            0))
                            mQueues.Add( _
                                    New ASCommQueue(mParent, String.Format("Device{0:00}:Write", deviceID), deviceID, New RequestActionType() {RequestActionType.Write}, 50))
                            mQueues.Add( _
                                    New ASCommQueue(mParent, String.Format("Device{0:00}:HDR", deviceID), deviceID, New RequestActionType() {RequestActionType.ReadHDR}, _
                                            0))
                    End Select
                Case Else
                    Return False
            End Select
            Return True
        End If
        Return False

    End Function


#End Region

End Class
