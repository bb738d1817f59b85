' Holds IRequest objects for one or more devices and runs them one at a time, leaving the actual
' I/O to a derived class through InitiateActiveRequest. Add checks each request, moves it from
' Setup to InProcess_InQueue and enqueues it. A fast repeating clock interval calls CheckQ, which
' either checks the active request for timeout or dequeues the next ready request and starts it.
' Marker requests are finished in place. When the active request raises Complete, the counters are
' updated, Updated is raised with a reason, and the active slot is cleared so a later tick can
' start the next request. The queue, the active request and the counters are changed under
' mQueueLockObject.
Imports Lantarel.C6.Clock
Imports Lantarel.C6.IOS.DataObjects
Imports Lantarel.C6.Messages

Public MustInherit Class QueueBase
    Implements IQueue
    Implements IQueueInternal


#Region "Public and internal members"

#Region "Construction..."

    ''' <summary>
    ''' Device-based constructor. A deviceID of 0 builds a queue with no device, no driver name and
    ''' no target path. Any other ID must already exist in the parent's DevicesManager, or an
    ''' exception is thrown before any state is set up.
    ''' </summary>
    Protected Sub New(ByVal parent As IOSMainCore, ByVal queueName As String, ByVal deviceID As Integer, _
                      ByVal supportedActionTypes As RequestActionType(), ByVal minimumDelayBetweenRequests As Integer)
        MyBase.New()

        '--- Find the named device  then see if the queue wants to be paramaterized with a driver and queue target path...
        Dim targetDevice As IOSDeviceCore = Nothing
        ' AndAlso stops the lookup when deviceID is 0, so targetDevice stays Nothing and the
        ' no-device branch below is taken.
        If (deviceID <> 0) AndAlso (Not parent.DevicesManager.Devices.TryGetValue(deviceID, targetDevice)) Then
            Throw New Exception(String.Format("[C6IOSCORE-0010] Cannot find device '{0}'. Cannot create queue '{1}'.",
                                              deviceID, queueName))
        End If

        If targetDevice Is Nothing Then
            '--- No device ID given in the constructor...
            Call NewCore(parent, queueName, Nothing, Nothing, _
                         supportedActionTypes, minimumDelayBetweenRequests)
        Else
            '--- There is a target device. Construct with its driver name and queue target path, then inform it of my existence...
            Call NewCore(parent, queueName, targetDevice.DriverName, targetDevice.QueueTargetPath, _
                         supportedActionTypes, minimumDelayBetweenRequests)
            ' NewCore has to run first because it creates mDevices; adding to the dictionary
            ' before that call would fail on a null reference.
            targetDevice.AddQueueReference(Me)

            '--- Add the target device to the queue...
            mDevices.Add(deviceID, targetDevice)
        End If
    End Sub

    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor. Base class for all queues.
    ''' </summary>
    '''--------------------------------------------------------------------------------
    Protected Sub New(ByVal parent As IOSMainCore, ByVal queueName As String, _
                      ByVal driverName As String, ByVal targetPath As String, _
                      ByVal supportedActionTypes As RequestActionType(), ByVal minimumDelayBetweenRequests As Integer)
        MyBase.New()

        ' The queue starts with no devices, so Add accepts requests for any device ID until
        ' AddDevice registers one.
        Call NewCore(parent, queueName, driverName, targetPath, _
                     supportedActionTypes, minimumDelayBetweenRequests)
    End Sub

    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' Core constructor.
    ''' </summary>
    '''--------------------------------------------------------------------------------
    Private Sub NewCore(ByVal parent As IOSMainCore, ByVal queueName As String, _
                            ByVal driverName As String, ByVal targetPath As String, _
                            ByVal supportedActionTypes As RequestActionType(), ByVal minimumDelayBetweenRequests As Integer)
        '--- Initialize variables...
        mDriverName = driverName                    ' Ok if this is nothing.
        mTargetPath = targetPath                    ' Ok if this is nothing.
        ' While this dictionary is empty, Add skips the device check, so the queue serves every
        ' device.
        mDevices = New Dictionary(Of Integer, IOSDeviceCore)
        mParent = parent                            ' Reference to the parent IOSMainCore
        mQueueName = queueName                      ' The name of the queue
        ' FIFO order: CheckQ always peeks and dequeues at the head, so requests start in the order
        ' they were added.
        mQueue = New Queue(Of IRequest)             ' List of all requests to process
        mSupportedActionTypes = New List(Of RequestActionType)          ' Populate the list from the SupportedActionTypes array
        ' A null or empty array leaves the list holding only Marker, which is added below.
        If supportedActionTypes IsNot Nothing AndAlso supportedActionTypes.Length > 0 Then
            For Each actionType As RequestActionType In supportedActionTypes
                mSupportedActionTypes.Add(actionType)
            Next
        End If
        '--- Ensure the Marker action is always supported
        If Not mSupportedActionTypes.Contains(RequestActionType.Marker) Then
            ' Markers are created by CreateMarkerRequest and finished by CheckQ itself, so every
            ' queue must accept them. Without this, Add would log C6IOSCORE-0012 for each marker,
            ' although it would still enqueue it.
            mSupportedActionTypes.Add(RequestActionType.Marker)
        End If
        ' The constructor stores the value as given. Only the MinimumDelayBetweenRequests setter
        ' clamps it to 0..60000.
        mMinimumDelayBetweenRequests = minimumDelayBetweenRequests
        ' mCheckQInterval is declared WithEvents, so this assignment hooks
        ' mCheckQInterval_IntervalExpired. From then on every expiry drives CheckQ.
        mCheckQInterval = mParent.Intervals.AddFastRepeatingInterval(cCheckQIntervalMilliseconds, _
                                                                     "Check queue " & mQueueName, Nothing)
    End Sub

    ''' <summary>
    ''' Requested polling period in milliseconds for the queue check interval.
    ''' </summary>
    Private Const cCheckQIntervalMilliseconds As Integer = 10


    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' Add the given device to this queue. If already present, nothing happens.
    ''' </summary>
    '''--------------------------------------------------------------------------------
    Protected Friend Function AddDevice(ByVal deviceID As Integer) As Boolean
        ' Idempotent: a device that is already present counts as success and is not registered
        ' with the device a second time.
        If mDevices.ContainsKey(deviceID) Then
            Return True
        End If

        Dim device As IOSDeviceCore = Nothing
        Dim success As Boolean = False

        ' Unlike the device-based constructor, an unknown ID does not throw; the function returns
        ' False and leaves the queue unchanged.
        If mParent.DevicesManager.Devices.TryGetValue(deviceID, device) Then
            mDevices.Add(deviceID, device)
            ' The link goes both ways: the queue keeps the device, and the device keeps a
            ' reference to this queue.
            device.AddQueueReference(Me)
            success = True
        End If

        Return success
    End Function

#End Region

#Region "IQueue members..."

#Region "Counter resets..."

    Public ReadOnly Property CompleteCountIOFailure() As Long Implements IQueue.CompleteCountIOFailure
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return mCompleteCountIOFailure
        End Get
    End Property

    Public ReadOnly Property CompleteCountIOSuccessCount() As Long Implements IQueue.CompleteCountIOSuccessCount
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return mCompleteCountIOSuccessCount
        End Get
    End Property

    Public ReadOnly Property CompleteCountOtherCount() As Long Implements IQueue.CompleteCountOtherCount
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return mCompleteCountOtherCount
        End Get
    End Property

    Public ReadOnly Property CompleteCountSimulatedCount() As Long Implements IQueue.CompleteCountSimulatedCount
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return mCompleteCountSimulatedCount
        End Get
    End Property

    ''' <summary>
    ''' Clears the peak and all four completion counters together under the queue lock. The next Add
    ''' raises the peak again to the queue depth at that moment.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Sub ResetCounters() Implements IQueue.ResetCounters
        SyncLock mQueueLockObject
            mPendingCountPeak = 0
            mCompleteCountIOFailure = 0L
            mCompleteCountIOSuccessCount = 0L
            mCompleteCountSimulatedCount = 0L
            mCompleteCountOtherCount = 0L
        End SyncLock
    End Sub

#End Region

    ''' <summary>
    ''' Returns the keys of the live dictionary, so later AddDevice calls also show up to a caller
    ''' that enumerates it afterwards.
    ''' </summary>
    Public ReadOnly Property DeviceIDs() As System.Collections.Generic.IEnumerable(Of Integer) Implements IQueue.DeviceIDs
        Get
            Return mDevices.Keys.AsEnumerable()
        End Get
    End Property

    Public ReadOnly Property DriverName() As String Implements IQueue.DriverName
        Get
            Return mDriverName
        End Get
    End Property

    Public ReadOnly Property TargetPath() As String Implements IQueue.TargetPath
        Get
            Return mTargetPath
        End Get
    End Property

    ''' <summary>
    ''' Reads the count without taking mQueueLockObject. It also includes cancelled requests that
    ''' CheckQ has not yet discarded.
    ''' </summary>
    Public ReadOnly Property PendingCount() As Integer Implements IQueue.PendingCount
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return mQueue.Count()
        End Get
    End Property

    Public ReadOnly Property PendingCountPeak() As Integer Implements IQueue.PendingCountPeak
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return mPendingCountPeak
        End Get
    End Property

    Public ReadOnly Property QueueName() As String Implements IQueue.QueueName
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return mQueueName
        End Get
    End Property

    Public ReadOnly Property SupportedActionTypes() As System.Collections.Generic.IList(Of RequestActionType) _
                                                 Implements IQueue.SupportedActionTypes
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return mSupportedActionTypes
        End Get
    End Property

    ''' <summary>
    ''' Default is False; derived queues can override it.
    ''' </summary>
    Public Overridable ReadOnly Property UsesASComm() As Boolean Implements IQueue.UsesASComm
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return False
        End Get
    End Property

    Public Property MinimumDelayBetweenRequests() As Integer Implements IQueue.MinimumDelayBetweenRequests
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return mMinimumDelayBetweenRequests
        End Get
        Set(ByVal value As Integer)
            ' Clamps to 0..60000 ms. For example, -5 is stored as 0 (no delay) and 90000 is stored
            ' as 60000.
            If value < 0 Then
                mMinimumDelayBetweenRequests = 0
            ElseIf value > 60000 Then
                mMinimumDelayBetweenRequests = 60000
            Else
                mMinimumDelayBetweenRequests = value
            End If
        End Set
    End Property


    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' Used to cancel all unstarted pending requests in the queue when they are 
    ''' being kept   around for historical purposes.
    ''' </summary>
    '''--------------------------------------------------------------------------------
    Public Sub CancelAllUnstartedRequests() Implements IQueueInternal.CancelAllUnstartedRequests
        ' Cancelling only changes the state. The entries stay in mQueue until
        ' CheckQ_ChooseARequestToInitiate reaches them at the head and discards them. Markers are
        ' skipped so they still complete. The active request has already been dequeued and is not
        ' affected.
        SyncLock mQueueLockObject
            For Each request As IRequest In mQueue
                If (request.State = RequestState.InProcess_InQueue) _
                        AndAlso (request.ActionType <> RequestActionType.Marker) Then
                    DirectCast(request, IRequestInternal).TrySetState(RequestState.Done_Cancelled)
                End If
            Next
        End SyncLock
        ' Raised after the lock is released, with device ID 0 because the cancel covered every
        ' device.
        RaiseEvent Updated(Me, New QueueUpdatedEventArgs(0, QueueUpdateReason.CancelledRequests))
    End Sub

    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' Used to cancel all UNSTARTED pending requests in the queue for the given device.
    ''' </summary>
    '''--------------------------------------------------------------------------------
    Public Sub CancelRequests(ByVal deviceID As Integer) Implements IQueueInternal.CancelRequests
        ' Same rule as CancelAllUnstartedRequests, limited to one device. Requests with DeviceID 0
        ' match only when 0 is passed.
        SyncLock mQueueLockObject
            For Each request As IRequest In mQueue
                If (request.State = RequestState.InProcess_InQueue) AndAlso (request.ActionType <> RequestActionType.Marker) _
                        AndAlso (request.DeviceID = deviceID) Then
                    DirectCast(request, IRequestInternal).TrySetState(RequestState.Done_Cancelled)
                End If
            Next
        End SyncLock
        RaiseEvent Updated(Me, New QueueUpdatedEventArgs(0, QueueUpdateReason.CancelledRequests))
    End Sub
    

    ''' <summary>
    ''' Markers use device ID 0 and go through the normal Add path. On a disabled queue the marker
    ''' is not enqueued, yet it is still returned in Setup state.
    ''' </summary>
    Friend Function CreateMarkerRequest(ByVal requestor As String) As IRequest
        '--- A marker request can be used to sequence any type of request...
        Dim markerRequest As IOSRequest = New IOSRequest(requestor, 0, RequestActionType.Marker, 0, Nothing)
        Me.Add(markerRequest)
        Return markerRequest
    End Function

    ''' <summary>
    ''' Explicit interface implementation that forwards to the Friend method, so internal callers
    ''' and interface callers share one code path.
    ''' </summary>
    Private Function CreateMarkerRequest_as_IRequest(ByVal requestor As String) As IRequest Implements IQueueInternal.CreateMarkerRequest
        Return Me.CreateMarkerRequest(requestor)
    End Function

    Friend Sub Add(ByVal request As IRequest)
        ' The disabled check comes first. A rejected request is dropped with only a diagnostic
        ' message: no exception, no state change and no Updated event.
        If mIsDisabled Then
            RaiseMessage(SeverityLevel.Diagnostic, "C6IOSCORE-0222",
                         String.Format("Cannot add request to queue '{0}'; queue is disabled.", mQueueName), _
                         "Requestor=" & request.Requestor)
            Return
        End If

        '--- Make sure the passed-in request is in a legal state for enqueuing...
        
        If request.State <> RequestState.Setup Then
            '--- Cannot add this. Must be in state setup...
            RaiseMessage(SeverityLevel.Diagnostic, "C6IOSCORE-0010",
                         String.Format("Cannot add request to queue '{0}'; request is not in a legal state for enqueueing.",
                                        mQueueName),
                         "State=" & request.State.ToString(),
                         "Requestor=" & request.Requestor)
            Return
        End If

        ' The device check runs only when the queue has devices. A request with DeviceID 0 always
        ' passes it.
        If mDevices.Count > 0 Then
            If (request.DeviceID <> 0) AndAlso (Not mDevices.ContainsKey(request.DeviceID)) Then
                '--- This is a multi-device queue, and this request requires a device.
                '    The device of this request is not supported by this queue...
                RaiseMessage(SeverityLevel.Diagnostic, "C6IOSCORE-0011",
                             String.Format("Cannot add request to queue '{0}'; queue does not service device '{1}'.",
                                           mQueueName, request.DeviceID), _
                             "State=" & request.State.ToString(),
                             "Requestor=" & request.Requestor)
                Return
            End If
        End If

        '--- Is the request action type supported in this queue?
        If Not mSupportedActionTypes.Contains(request.ActionType) Then
            ' An unsupported action type is only logged. The request falls through and is enqueued
            ' like any other.
            RaiseMessage(SeverityLevel.Diagnostic, "C6IOSCORE-0012",
                         String.Format("Queue '{0}'does not support action type '{1}'. Request will be added to the queue anyway; investigate.",
                                       mQueueName, request.ActionType.ToString()),
                         "Requestor=" & request.Requestor)
        End If

        '--- I think we are good to go...
        '    1. Lock the queue.
        '    2. Set it's state to InProcess_InQueue..

        If request.State = RequestState.Setup Then
            ' State and queue name are set under the same lock that CheckQ uses to peek, so CheckQ
            ' never sees the request before it is InProcess_InQueue. A head entry in any state
            ' other than InProcess_InQueue or Done_Cancelled is discarded as illegal.
            SyncLock mQueueLockObject
                With DirectCast(request, IRequestInternal)
                    .TrySetState(RequestState.InProcess_InQueue)
                    .SetQueueName(Me.QueueName)
                End With

                '--- 3. Add it to the queue.
                mQueue.Enqueue(request)
                ' Tracks the deepest backlog since the last reset. For example, if the count
                ' becomes 3 while the peak is 2, the peak becomes 3.
                If mQueue.Count > mPendingCountPeak Then
                    mPendingCountPeak = mQueue.Count
                End If

                '--- That's it. My work is done. The queue will process it from here.
            End SyncLock
        End If

        ' Raised outside the lock with the request's own device ID, so handlers do not run while
        ' the queue is locked.
        RaiseEvent Updated(Me, New QueueUpdatedEventArgs(request.DeviceID, QueueUpdateReason.AddedRequest))
    End Sub

    Private Sub Add_IRequest(ByVal request As IRequest) Implements IQueueInternal.Add
        Me.Add(request)
    End Sub

    Private Sub Add_CollectionOfIRequests(ByVal requests As System.Collections.Generic.IEnumerable(Of IRequest)) Implements IQueueInternal.Add
        Me.Add(requests)
    End Sub

    ''' <summary>
    ''' A null collection is ignored. Each element goes through the single-request Add, so each one
    ''' gets its own checks, its own rejection message and its own Updated event.
    ''' </summary>
    Friend Sub Add(ByVal requests As System.Collections.Generic.IEnumerable(Of IRequest))
        If requests Is Nothing Then
            Exit Sub
        End If
        For Each request As IRequest In requests
            Me.Add(request)
        Next
    End Sub

#End Region

#End Region

#Region "Protected members..."

    ''' <summary>
    ''' Shared by Add, the cancel methods, ResetCounters, CheckQ and the completion handler.
    ''' </summary>
    Protected mQueueLockObject As Object = New Object()         ' Lock object
    Protected mParent As IOSMainCore                            ' Parent IOSMainCore
    ''' <summary>
    ''' Its IntervalExpired event is the only trigger for CheckQ shown here.
    ''' </summary>
    Private WithEvents mCheckQInterval As ClockInterval         ' Initiates a queue check at a fixed msec interval
    Protected mQueueName As String                              ' Name of the queue
    Protected mDevices As IDictionary(Of Integer, IOSDeviceCore)               ' Target devices by device ID (key)
    Protected mDriverName As String                             ' Which driver to use for this queue
    Protected mTargetPath As String                             ' Which QueueTargetPath to use for this queue
    Protected mSupportedActionTypes As IList(Of RequestActionType)          ' Instance member to store supported action types
    Protected mMinimumDelayBetweenRequests As Integer            ' Minimum milliseconds between initiated requests

    ''' <summary>
    ''' Only ever raised by Add and lowered by ResetCounters.
    ''' </summary>
    Protected mPendingCountPeak As Integer                      ' Maximum depth the pending queue has ever reached

    Protected mCompleteCountIOFailure As Long                   ' Count of entries which completed with I/O failure from this queue
    Protected mCompleteCountIOSuccessCount As Long              ' Count of entries which completed successfully from this queue
    Protected mCompleteCountSimulatedCount As Long                ' Count of entries which completed as simulated I/O
    Protected mCompleteCountOtherCount As Long                  ' Count of entries which completed any other way

    Protected mQueue As Queue(Of IRequest)                      ' List of all requests to process
    ''' <summary>
    ''' Set only by Disable and read only by Add. Requests that are already enqueued are still
    ''' processed.
    ''' </summary>
    Private mIsDisabled As Boolean                              ' Basic flag to disallowed requests into disabled queues
    ''' <summary>
    ''' WithEvents, so assigning a request hooks its Complete event, and setting the field to
    ''' Nothing unhooks it.
    ''' </summary>
    Protected WithEvents mActiveRequest As IRequest             ' Which Request is currently active, if any


    ''' <summary>
    ''' Derived classes start the I/O here. No other request starts until this one raises Complete,
    ''' because mActiveRequest is cleared only in OnActiveRequestComplete.
    ''' </summary>
    Protected MustOverride Sub InitiateActiveRequest(ByVal activeRequest As IRequest)


    ''' <summary>
    ''' Forwards the sender as IRequest. The handler then works on mActiveRequest rather than on the
    ''' sender.
    ''' </summary>
    Private Sub mActiveRequest_Complete(ByVal sender As Object, e As RequestCompleteEventArgs) Handles mActiveRequest.Complete
        Call OnActiveRequestComplete(CType(sender, IRequest), e)
    End Sub

    Private Sub OnActiveRequestComplete(ByVal sender As IRequest, ByVal e As RequestCompleteEventArgs)
        Static s_LastFinalActiveRequestState As RequestState

        ' SyncLock is reentrant on the same thread. A marker that completes inside CheckQ, which
        ' already holds this lock, can therefore enter here without deadlocking.
        SyncLock mQueueLockObject
            Debug.Assert(mActiveRequest IsNot Nothing, "[C6IOSCORE-0013]")

            Dim updateReason As QueueUpdateReason = QueueUpdateReason.Other

            ' A request that will retry immediately counts only as Other, and the update reason
            ' stays Other; success and failure are not counted for it.
            If e.WillRetryImmediately Then
                mCompleteCountOtherCount += 1
            Else
                ' Real I/O types are counted by final state. Done_Success counts as success;
                ' Done_Failed, Done_TimedOut and Done_IOError count as failure; anything else,
                ' such as Done_Cancelled, counts as Other.
                Select Case mActiveRequest.ActionType
                    Case RequestActionType.Read, RequestActionType.ReadMulti, RequestActionType.ReadHDR, RequestActionType.Write
                        '--- Increment the appropriate complete count (Success/Failure)...
                        Select Case mActiveRequest.State
                            Case RequestState.Done_Success
                                mCompleteCountIOSuccessCount += 1
                            Case RequestState.Done_Failed, RequestState.Done_TimedOut, RequestState.Done_IOError
                                mCompleteCountIOFailure += 1
                            Case Else
                                mCompleteCountOtherCount += 1
                        End Select

                        ' Builds a single line for the write log. For example, two items give
                        ' "A=1; B=2". A UDT item contributes only its address.
                        If (mActiveRequest.ActionType = RequestActionType.Write) Then
                            Dim flattenedWriteList As String = String.Empty
                            For Each writeItem As IRequestItem In mActiveRequest.Items()
                                If Not String.IsNullOrEmpty(flattenedWriteList) Then
                                    flattenedWriteList &= "; "
                                End If
                                If HardwareDataTypeFunctions.IsHardwareDataTypeIDaUDT(writeItem.HWDataType) Then
                                    Debug.Assert(False, "[C6IOSCORE-0014] IOS does not support writing to UDTs.",
                                                        writeItem.HWAddress)
                                    flattenedWriteList &= writeItem.HWAddress
                                Else
                                    flattenedWriteList &= String.Format("{0}={1}", writeItem.HWAddress, writeItem.Value.ToString())
                                End If
                            Next
                            If e.Succeeded Then
                                RaiseMessage(SeverityLevel.Diagnostic_Detail5, "C6IOSCORE-0015",
                                             "    Write succeeded.",
                                             flattenedWriteList,
                                             "Queue=" & mQueueName,
                                             "Requestor=" & mActiveRequest.Requestor)
                            Else
                                RaiseMessage(SeverityLevel.Diagnostic_Detail5, "C6IOSCORE-0016",
                                             "    WRITE FAILED.",
                                             flattenedWriteList,
                                             "Queue=" & mQueueName,
                                             "Requestor=" & mActiveRequest.Requestor)
                            End If
                        End If

                        s_LastFinalActiveRequestState = mActiveRequest.State
                    ' Simulated completions are counted only as simulated, whatever their final
                    ' state.
                    Case RequestActionType.SimulateRead, RequestActionType.SimulateReadMulti, RequestActionType.SimulateReadHDR, RequestActionType.SimulateWrite
                        mCompleteCountSimulatedCount += 1
                    ' Markers and any other action type land here and count as Other.
                    Case Else
                        Debug.Assert(mActiveRequest.ActionType = RequestActionType.Marker, "[C6IOSCORE-0017]")
                        mCompleteCountOtherCount += 1
                End Select

                '--- Indicate Queue Updated Event Args reason.
                Select Case mActiveRequest.State
                    Case RequestState.Done_Success
                        Select Case mActiveRequest.ActionType
                            Case RequestActionType.Read, RequestActionType.ReadMulti, RequestActionType.ReadHDR
                                updateReason = QueueUpdateReason.ReadSucceeded
                            Case RequestActionType.Write
                                updateReason = QueueUpdateReason.WriteSucceeded
                        End Select
                    Case RequestState.Done_Failed, RequestState.Done_TimedOut, RequestState.Done_IOError
                        Select Case mActiveRequest.ActionType
                            Case RequestActionType.Read, RequestActionType.ReadMulti, RequestActionType.ReadHDR
                                updateReason = QueueUpdateReason.ReadFailed
                            Case RequestActionType.Write
                                updateReason = QueueUpdateReason.WriteFailed
                        End Select
                End Select
            End If

            ' Unlike the other Updated calls, this one is raised while the queue lock is held, so
            ' handlers run inside the lock.
            RaiseEvent Updated(Me, New QueueUpdatedEventArgs(mActiveRequest.DeviceID, updateReason))

            ' Clearing the slot lets a later CheckQ start the next request. It also detaches the
            ' Complete handler from the finished request.
            mActiveRequest = Nothing
        End SyncLock
    End Sub

#Region "Check queue..."

    '''--------------------------------------------------------------------------------
    ''' <summary>
    ''' Regularly polls the queue to see if anything is in it for me to do and
    ''' maintains an active request if it exists.
    ''' </summary>
    '''--------------------------------------------------------------------------------
    Private Sub mCheckQInterval_IntervalExpired(ByVal sender As Object, ByVal e As System.EventArgs) Handles mCheckQInterval.IntervalExpired
        ' Runs on each expiry of the fast repeating interval.
        OnCheckQIntervalElapsed()
    End Sub

    ''' <summary>
    ''' Overridable so a derived queue can add work around the check or replace it.
    ''' </summary>
    Protected Overridable Sub OnCheckQIntervalElapsed()
        CheckQ()
    End Sub

    ''' <summary>
    ''' Each tick does one step only: it checks the active request or starts a new one, never both.
    ''' After a completion, the next request therefore starts on a later tick.
    ''' </summary>
    Protected Sub CheckQ()
        SyncLock mQueueLockObject
            If mActiveRequest IsNot Nothing Then
                '--- There is an active request. Can I remove it from the queue?
                CheckQ_CheckActiveRequest()
            Else
                If mQueue.Count > 0 Then
                    '--- Nothing is active but there are more requests to process.
                    '    Take the next one.
                    CheckQ_ChooseARequestToInitiate()
                End If
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Only times out the request. The state change is expected to raise Complete, and
    ''' OnActiveRequestComplete then clears mActiveRequest.
    ''' </summary>
    Private Sub CheckQ_CheckActiveRequest()
        Debug.Assert(mActiveRequest IsNot Nothing, "[C6IOSCORE-0018]")
        With DirectCast(mActiveRequest, IRequestInternal)
            '--- Has the request timed out?
            If .ElapsedScanTime > mActiveRequest.Timeout Then
                '--- This request has timed out.
                If mActiveRequest.Timeout = IOSRequest.DebuggingTimeout Then
                    RaiseMessage(SeverityLevel.Diagnostic_Detail5, "C6IOSCORE-0189-B",
                                 "Request is being cancelled because it timed out. Debugging took too long.",
                                 "Requestor=" & mActiveRequest.Requestor)
                Else
                    RaiseMessage(SeverityLevel.Diagnostic_Detail5, "C6IOSCORE-0020",
                                 "Request is being cancelled because it timed out.",
                                 "Requestor=" & mActiveRequest.Requestor)
                End If
                .TrySetState(RequestState.Done_TimedOut)
                Exit Sub
            End If
        End With
    End Sub

    ''' <summary>
    ''' The VB Static local keeps the last start time between calls. Its first value is 0, so the
    ''' first request is never held off.
    ''' </summary>
    Private Sub CheckQ_ChooseARequestToInitiate()
        Static mLastRequestQHoldOffTime_AsTickCount As Long

        Debug.Assert(mActiveRequest Is Nothing, "[C6IOSCORE-0021]")

        '--- Do I want to delay because the requestor is continually flooding the port with requests?
        Dim currentTickCount As Long = System.DateTime.Now.Ticks()
        If mMinimumDelayBetweenRequests > 0 AndAlso _
                (Math.Abs(currentTickCount - mLastRequestQHoldOffTime_AsTickCount) \ TimeSpan.TicksPerMillisecond _
                        < mMinimumDelayBetweenRequests) Then
            Return
        End If

        ' Clears cancelled and illegal entries off the head until a ready request is found or the
        ' queue is empty.
        While mQueue.Count > 0
            Dim topRequest As IRequest = mQueue.Peek()
            Select Case topRequest.State
                Case RequestState.InProcess_InQueue
                    '--- It's ready to be dequeued and initiated.
                    Exit While

                Case RequestState.Done_Cancelled
                    '--- Don't bother initiating this; it's been cancelled. Discard it.
                    mQueue.Dequeue()
                Case Else
                    RaiseMessage(SeverityLevel.Diagnostic, "C6IOSCORE-0022",
                                 String.Format("Request is in illegal state '{0}'. Cannot initiate request. Removed request from queue '{1}'.",
                                               topRequest.State.ToString(), mQueueName),
                                 "Requestor=" & topRequest.Requestor)
                    mQueue.Dequeue()
            End Select
        End While
        ' Everything was discarded, so nothing starts and the hold-off timestamp stays unchanged.
        If (mQueue.Count = 0) Then
            Exit Sub
        End If

        '--- Initiate request
        mActiveRequest = mQueue.Dequeue()
        ' The timestamp is updated only when a request actually starts, so the delay is measured
        ' between starts.
        mLastRequestQHoldOffTime_AsTickCount = currentTickCount

        ' A marker completes at once by passing through WaitingForIOResponse to Done_Success. It
        ' proves that every request ahead of it in the queue has finished.
        If mActiveRequest.ActionType = RequestActionType.Marker Then
            '--- If it's a marker request, finish it right away
            With DirectCast(mActiveRequest, IRequestInternal)
                .TrySetState(RequestState.InProcess_WaitingForIOResponse)
                .TrySetState(RequestState.Done_Success)
            End With
        Else
            InitiateActiveRequest(mActiveRequest)
        End If
    End Sub

    ''' <summary>
    ''' Set without the lock. It only stops future Add calls; requests already queued or active
    ''' carry on.
    ''' </summary>
    Public Sub Disable() Implements IQueueInternal.Disable
        mIsDisabled = True
    End Sub
#End Region

#End Region

#Region "public Events"
    ''' <summary>
    ''' Raised by Add, by both cancel methods and on completion. Device ID 0 in the args means the
    ''' change was not tied to one device.
    ''' </summary>
    Public Event Updated(ByVal sender As Object, ByVal e As QueueUpdatedEventArgs)
#End Region

End Class
