Imports System.Threading
Imports System.Diagnostics
Imports Lantarel.C6.IOS.DataObjects
Imports Lantarel.C6.Messages

'---------------------------------------------------------------------------
Public Class IOSRequest
    Implements IRequest, IRequestInternal

    ''' <summary>
    ''' Serializes TrySetState so the done check, state change, item completion and Complete
    ''' event run as one step; the property getters read state without taking this lock.
    ''' </summary>
    Private mSetStateLockObject As New Object

    ''' <summary>
    ''' Used when the constructor gets a timeout of zero or less.
    ''' </summary>
    Public Const DefaultTimeout As Integer = 8000
    Public Const DebuggingTimeout As Integer = 600001

    'Data members
    Private mRequestor As String
    Private mQueueName As String
    Private mDeviceID As Integer
    Private mActionType As RequestActionType
    Private mState As RequestState
    ''' <summary>
    ''' Set once item completion has run, so items are not completed twice; only ResetCore
    ''' clears it.
    ''' </summary>
    Private mIOResultsHaveBeenCopied As Boolean

    ''' <summary>
    ''' Cleared after item completion and again in Finally, so it is never left set once
    ''' TrySetState returns.
    ''' </summary>
    Private mStateDoneButStillInProgress As Boolean     'This is to get around a weird situation where the state is set to done and the results are write
    'But the lock that is obtained when changing the state is still held when the results are copied
    'to the user end client items. Therefor the calls to the object are still in progress but the 
    'state is done (because... well there are no more results). Therefor this flag is set to keep the state
    'in progress until the call to the client AfterRequest method is actually completed.

    Private mScanTime As Int32
    ''' <summary>
    ''' Runs only from entry into InProcess_WaitingForIOResponse until the next done state.
    ''' </summary>
    Private mScanTimeStopwatch As New Stopwatch

    Private mTimeout As Integer
    Private mItems As New List(Of IRequestItem)

    Public Event Complete As IRequest.CompleteEventHandler Implements IRequest.Complete


    Public Sub New(ByVal requestor As String, _
                       ByVal deviceID As Integer, _
                       ByVal actionType As RequestActionType, _
                       ByVal timeout As Integer, _
                       ByVal items As IEnumerable(Of IRequestItem))
        mRequestor = requestor
        mDeviceID = deviceID
        mActionType = actionType
        mTimeout = timeout
        ' A timeout of zero or less falls back to DefaultTimeout, so 0 and -1 both become
        ' 8000.
        If mTimeout <= 0 Then
            mTimeout = DefaultTimeout
        End If

        mItems = New List(Of IRequestItem)
        ' Null items give an empty request. The items are added to a new private list, so
        ' later additions to the passed collection don't reach the request.
        If items IsNot Nothing Then
            mItems.AddRange(items)
        End If
    End Sub


    Public ReadOnly Property ActionType() As RequestActionType Implements IRequest.ActionType
        <DebuggerStepThrough()> Get
            Return mActionType
        End Get
    End Property

    Public ReadOnly Property QueueName() As String Implements IRequest.QueueName
        <DebuggerStepThrough()> Get
            Return mQueueName
        End Get
    End Property

    <DebuggerStepThrough()> _
    Friend Sub SetQueueName(ByVal name As String) Implements IRequestInternal.SetQueueName
        mQueueName = name
    End Sub

    Public ReadOnly Property DeviceID() As Integer Implements IRequest.DeviceID
        <DebuggerStepThrough()> Get
            Return mDeviceID
        End Get
    End Property

    Public ReadOnly Property Requestor() As String Implements IRequest.Requestor
        <DebuggerStepThrough()> Get
            Return mRequestor
        End Get
    End Property

    Public ReadOnly Property ScanTime() As Integer Implements IRequest.ScanTime
        <DebuggerStepThrough()> Get
            Return mScanTime
        End Get
    End Property

    Public ReadOnly Property State() As RequestState Implements IRequest.State
        <DebuggerStepThrough()> Get
            Return mState
        End Get
    End Property

    ''' <summary>
    ''' TrySetState never stores Done_RetryImmediately, because a retry puts the state back to
    ''' InProcess_InQueue.
    ''' </summary>
    Public ReadOnly Property IsDone() As Boolean Implements IRequest.IsDone
        <DebuggerStepThrough()> Get
            Select Case mState
                Case RequestState.Done_Cancelled, _
                     RequestState.Done_CancelledAfterIO, _
                     RequestState.Done_CancelledBadSetup, _
                     RequestState.Done_CancelledDuplicateWrite, _
                     RequestState.Done_IOFailed, _
                     RequestState.Done_IOFailedPartial, _
                     RequestState.Done_Success, _
                     RequestState.Done_TimedOut, _
                     RequestState.Done_UnknownDriver, _
                     RequestState.Done_RetryImmediately
                    Return True

                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Setup and done states report not in progress, except while TrySetState is still
    ''' completing items.
    ''' </summary>
    Public ReadOnly Property IsInProgress() As Boolean Implements IRequest.IsInProgress
        <DebuggerStepThrough()> Get
            Select Case mState
                Case RequestState.InProcess_GettingIOResults, _
                   RequestState.InProcess_InQueue, _
                   RequestState.InProcess_PreparingIO, _
                   RequestState.InProcess_WaitingForIOResponse
                    Return True

                Case Else
                    If mStateDoneButStillInProgress Then Return True
                    Return False
            End Select
        End Get
    End Property


    ''' <summary>
    ''' A new array on each call, so replacing its entries does not change the request's items.
    ''' </summary>
    Public ReadOnly Property Items() As IRequestItem() Implements IRequest.Items
        <DebuggerStepThrough()> Get
            Return mItems.ToArray
        End Get
    End Property


    Public ReadOnly Property Timeout() As Integer Implements IRequest.Timeout
        <DebuggerStepThrough()> Get
            Return mTimeout
        End Get
    End Property

    ''' <summary>
    ''' Reads the stopwatch live: it grows while waiting and holds the final time once done,
    ''' until the next wait restarts it.
    ''' </summary>
    Private ReadOnly Property ElapsedScanTime() As Long Implements IRequestInternal.ElapsedScanTime
        Get
            Return mScanTimeStopwatch.ElapsedMilliseconds
        End Get
    End Property

#Region " Enhancements to request items "

    '--------------------------------------------------------------------------------------------
    '-------- TrySetState -----------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Changes the state of the request. If the state is set to a done state then Complete event
    ''' is raised if needed and the OnRequestComplete function for all of the items will be called
    ''' if all of the items have not already been updated.
    ''' </summary>
    ''' <param name="newState"></param>
    ''' <returns>true if the state is changed.
    ''' false if the state is not changed because the new state is a done state and the 
    ''' request is already in a done state.</returns>
    ''' <remarks>
    ''' By design this will not make the state go backwards once its in a done state. Once the request is done,
    ''' A user Preforming asynchronous requests can safely rely on this. They could WATCH for the state to 
    ''' be a done state then be sure it does not change to in progress.
    ''' (This part of the code happens to be called sychronously too, but this feature should not be 
    ''' relied on as it may change.)
    ''' </remarks>
    Friend Function TrySetState(ByVal newState As RequestState) As Boolean Implements IRequestInternal.TrySetState
        ' The done check and the state change share this lock, so of two racing done
        ' transitions only the first fires events and the second returns False.
        SyncLock mSetStateLockObject
            '----- Define simple flags to set as fired for events that are processed.
            Dim scanTimeStartFlag As Boolean
            Dim isDoneSoFireEventsFlag As Boolean

            Dim completeEventArgs As RequestCompleteEventArgs = Nothing

            Try
                Select Case newState

                    Case RequestState.InProcess_WaitingForIOResponse
                        ' Each entry into waiting restarts the timer from zero, so a retried
                        ' request measures only its last attempt.
                        scanTimeStartFlag = True

                        mState = newState

                    Case RequestState.Done_Success

                        ' Once done, a second done state changes nothing: no state, scan time
                        ' or events.
                        If Me.IsDone Then Return False
                        isDoneSoFireEventsFlag = True
                        completeEventArgs = New RequestCompleteEventArgs(True)
                        mStateDoneButStillInProgress = True

                        mState = newState

                    Case RequestState.Done_IOFailed, _
                        RequestState.Done_IOFailedPartial, _
                        RequestState.Done_TimedOut, _
                        RequestState.Done_UnknownDriver, _
                        RequestState.Done_CancelledBadSetup, _
                        RequestState.Done_Cancelled, _
                        RequestState.Done_CancelledDuplicateWrite, _
                        RequestState.Done_CancelledAfterIO

                        If Me.IsDone Then Return False
                        isDoneSoFireEventsFlag = True
                        completeEventArgs = New RequestCompleteEventArgs(False)
                        mStateDoneButStillInProgress = True

                        mState = newState

                    Case RequestState.Done_RetryImmediately

                        If Me.IsDone Then Return False
                        isDoneSoFireEventsFlag = True
                        ' Items are still completed and Complete still fires, with
                        ' WillRetryImmediately True. The stored state goes back to the queue,
                        ' so IsDone is False afterwards and a later done state is accepted.
                        completeEventArgs = New RequestCompleteEventArgs(False, True)
                        mStateDoneButStillInProgress = True

                        'Since retry immediately means the state really isn't done, set it to setup here.
                        mState = RequestState.InProcess_InQueue

                    Case Else
                        ' Other states are stored without the done check.
                        mState = newState

                End Select

                '----- Manage start/stop of scan time timer
                If scanTimeStartFlag Then
                    mScanTimeStopwatch.Reset()
                    mScanTimeStopwatch.Start()

                ElseIf isDoneSoFireEventsFlag Then
                    'When done set scan time
                    If mScanTimeStopwatch.IsRunning = True Then
                        ' Only a running stopwatch is read, so a request that finishes without
                        ' waiting keeps its previous ScanTime.
                        mScanTimeStopwatch.Stop()
                        Dim time As Long
                        time = mScanTimeStopwatch.ElapsedMilliseconds
                        ' Elapsed time above Int32.MaxValue milliseconds (about 24.8 days) is
                        ' clamped to Int32.MaxValue.
                        If time >= 0 AndAlso time <= Int32.MaxValue Then
                            mScanTime = CInt(time)
                        Else
                            mScanTime = Int32.MaxValue
                        End If
                    End If

                End If

                '----- Fire Events
                If completeEventArgs IsNot Nothing Then

                    'Since the request is done set each item to show that the value should not
                    'be changed because there were no updates. This is assumed to be true 
                    'in the case of setup, cancelled, timedOut, bad results etc..
                    CallOnRequestCompleteForAllItemsCore(completeEventArgs.TStamp, completeEventArgs.Succeeded) 'Calls OnRequestComplete if not already called
                    ' Cleared before logging and raising Complete, so IsInProgress is already
                    ' False while Complete handlers run.
                    mStateDoneButStillInProgress = False

                    'Log state change.
                    MessageRaising.RaiseMessage(SeverityLevel.Debug3, "C6IOSCORE-0072", String.Format("Request '{0}': {1}", mRequestor, mState.ToString))

                    'Raise the complete event
                    RaiseEvent Complete(Me, completeEventArgs)

                End If

            Catch ex As Exception
                'Ignore (yeah, sweep under the carpet)
            Finally
                ' Also cleared here so an exception from items or handlers cannot leave
                ' IsInProgress stuck True. The exception goes no further and the method still
                ' returns True.
                mStateDoneButStillInProgress = False
            End Try

            ' True even when an exception occurred; only a done-to-done transition returns
            ' False.
            Return True

        End SyncLock

    End Function


    '--------------------------------------------------------------------------------------------
    '-------- CallOnRequestCompleteForAllItems --------------------------------------------------
    '--------------------------------------------------------------------------------------------
    ''' <summary>
    ''' iif the OnRequestComplete has not already been called for all of the items
    ''' call it.
    ''' Note that this is just a more protected case of a call from within the core.
    ''' </summary>
    ''' <param name="tstamp"></param>
    ''' <param name="succeeded"></param>
    ''' <remarks></remarks>
    Friend Sub CallOnRequestCompleteForAllItems(ByVal tstamp As Date, ByVal succeeded As Boolean)
        ' Meant only while results are being fetched; the assert acts in debug builds only.
        Debug.Assert(mState = RequestState.InProcess_GettingIOResults)
        CallOnRequestCompleteForAllItemsCore(tstamp, succeeded)
    End Sub

    '--------------------------------------------------------------------------------------------
    '-------- CallOnRequestCompleteForAllItemsCore ----------------------------------------------
    '--------------------------------------------------------------------------------------------
    ''' <summary>
    ''' iif the OnRequestComplete has not already been called for all of the items
    ''' call it.
    ''' </summary>
    ''' <param name="tstamp"></param>
    ''' <param name="succeeded"></param>
    ''' <remarks></remarks>
    Private Sub CallOnRequestCompleteForAllItemsCore(ByVal tstamp As Date, ByVal succeeded As Boolean)
        ' Runs at most once per cycle until ResetCore clears the flag. For write and
        ' simulated-write actions the flag is set without notifying any item.
        If mIOResultsHaveBeenCopied Then Exit Sub

        Select Case ActionType
            Case RequestActionType.Read, RequestActionType.ReadMulti, RequestActionType.ReadHDR, _
                 RequestActionType.SimulateRead, RequestActionType.SimulateReadMulti, RequestActionType.SimulateReadHDR
                'We do this to verify that we did not miss a call for a undefined reason.
                'Note that in some cases, the user may have called this themselves.
                For Each item As IRequestItem In mItems
                    ' IOSRequestItem ignores repeat calls, so an item the user already
                    ' completed keeps its first completion.
                    item.OnRequestComplete(tstamp, succeeded)
                Next
        End Select
        mIOResultsHaveBeenCopied = True
    End Sub

#End Region

    '--------------------------------------------------------------------------------------------
    '-------- Reset -----------------------------------------------------------------------------
    '-------- ResetCore -------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------
    Private Sub ChangeActionTypeToSimulate() Implements IRequestInternal.ChangeActionTypeToSimulate
        ' Only the four real action types are mapped; any other value, including one already
        ' simulated, stays as it is.
        Select Case mActionType
            Case RequestActionType.Read : mActionType = RequestActionType.SimulateRead
            Case RequestActionType.ReadMulti : mActionType = RequestActionType.SimulateReadMulti
            Case RequestActionType.ReadHDR : mActionType = RequestActionType.SimulateReadHDR
            Case RequestActionType.Write : mActionType = RequestActionType.SimulateWrite
        End Select
    End Sub

    ''' <summary>
    ''' Inverse of ChangeActionTypeToSimulate; non-simulated values stay as they are.
    ''' </summary>
    Private Sub ChangeActionTypeToNonSimulate() Implements IRequestInternal.ChangeActionTypeToNonSimulate
        Select Case mActionType
            Case RequestActionType.SimulateRead : mActionType = RequestActionType.Read
            Case RequestActionType.SimulateReadMulti : mActionType = RequestActionType.ReadMulti
            Case RequestActionType.SimulateReadHDR : mActionType = RequestActionType.ReadHDR
            Case RequestActionType.SimulateWrite : mActionType = RequestActionType.Write
        End Select
    End Sub

    ''' <summary>
    ''' Every listed state ends in ResetCore; in-progress states only add a debug assert and a
    ''' warning first. States not listed are left untouched.
    ''' </summary>
    Public Sub Reset() Implements IRequest.Reset
        Select Case mState
            Case RequestState.Setup
                ResetCore()

            Case RequestState.InProcess_GettingIOResults, _
                RequestState.InProcess_WaitingForIOResponse, _
                RequestState.InProcess_PreparingIO, _
                RequestState.InProcess_InQueue, _
                RequestState.Done_RetryImmediately
                Debug.Assert(False, "[C6IOSCORE-0073] Resetting request state is not allowed in this state")
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0074", String.Format("Reset should never occur when request is in state '{0}'. Requestor={1}", mState.ToString, mRequestor))
                ResetCore()

            Case RequestState.Done_Success, _
                RequestState.Done_IOFailed, _
                RequestState.Done_IOFailedPartial, _
                RequestState.Done_TimedOut, _
                RequestState.Done_UnknownDriver, _
                RequestState.Done_CancelledBadSetup, _
                RequestState.Done_Cancelled, _
                RequestState.Done_CancelledDuplicateWrite, _
                RequestState.Done_CancelledAfterIO
                ResetCore()
        End Select
    End Sub

    ''' <summary>
    ''' Clears item data and completion flags and restores the non-simulated action type.
    ''' Timeout, queue name and the scan stopwatch are kept.
    ''' </summary>
    Private Sub ResetCore()
        mState = RequestState.Setup
        mScanTime = 0
        For Each ri As IRequestItem In mItems
            'Clear the current value and reseta flags etc.
            ri.Value.ClearData()
            ri.ResetOnRequestCompleteCalledFlag()
        Next
        mIOResultsHaveBeenCopied = False
        ChangeActionTypeToNonSimulate()
    End Sub

End Class
