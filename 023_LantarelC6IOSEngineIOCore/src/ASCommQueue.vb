' Sends read and write requests for one device through the ASComm driver manager, then turns the
' asynchronous completions back into request and channel state. InitiateActiveRequest collects the
' ASComm item already attached to each request item and converts write values. It then starts a
' threaded read or write on the parent's ASCommManager, with ReadOrWriteAsyncCompleteCallback as
' the completion target. The callback checks that the completion belongs to the queue's active
' request, copies read values into the request items and notifies each item. It then sets the
' request's final state from how many items succeeded. Both methods hold mQueueLockObject for
' their whole body, so setup and completion handling on this queue do not run concurrently on
' different threads.
#Region " Imports "

Imports Lantarel.C6
Imports Lantarel.C6.Messages
Imports AutomatedSolutions.Win.Comm
Imports Lantarel.C6.IOS.DataObjects

#End Region

Public Class ASCommQueue
    Inherits QueueBase


#Region " Constructors "

    Friend Sub New(ByVal parent As IOSMainCore, ByVal queueName As String, ByVal deviceID As Integer, ByVal supportedActionTypes As RequestActionType(), _
            ByVal minimumDelayBetweenRequests As Integer)

        MyBase.New(parent, queueName, deviceID, supportedActionTypes, minimumDelayBetweenRequests)

        ' Only the two ASComm driver names are accepted. Any other name is reported as an error,
        ' but construction carries on afterwards instead of throwing.
        If Me.DriverName <> "ASABTCP" _
                AndAlso Me.DriverName <> "ASGESRTP" Then
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0049", String.Format("Unknown driver name '{0}' for ASComm queue", Me.DriverName))
        End If

    End Sub

#End Region

#Region " Overridables "

    Public Overrides ReadOnly Property UsesASComm() As Boolean
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Marks the request as preparing IO, then either hands it to ASComm or ends it in
    ''' Done_CancelledBadSetup. Each request item must already carry an ASComm Item in
    ''' CommVendorTag, or the DirectCast throws.
    ''' </summary>
    Protected Overrides Sub InitiateActiveRequest(ByVal activeRequest As IRequest)

        SyncLock mQueueLockObject
            DirectCast(activeRequest, IRequestInternal).TrySetState(RequestState.InProcess_PreparingIO)

            Dim goodToGo As Boolean = True
            ' The array keeps the request items' order, but the callback finds each request item
            ' through the ASComm item's Tag rather than by position.
            Dim asItems As Item() = New Item(activeRequest.Items.Length - 1) {}
            For i As Integer = 0 To activeRequest.Items.Length - 1
                asItems(i) = DirectCast(activeRequest.Items(i).CommVendorTag, Item)
            Next

            ' All three read kinds share one threaded read call; only the completion state tells
            ' them apart.
            If activeRequest.ActionType = RequestActionType.Read _
                    OrElse activeRequest.ActionType = RequestActionType.ReadMulti _
                    OrElse activeRequest.ActionType = RequestActionType.ReadHDR Then
                mParent.ASCommManager.BeginReadThreaded(activeRequest, asItems, AddressOf ReadOrWriteAsyncCompleteCallback)
            ElseIf activeRequest.ActionType = RequestActionType.Write Then
                ' values is filled in the same order as asItems, so each value goes to the item at
                ' the same index.
                Dim values(activeRequest.Items.Length - 1) As Object
                For i As Integer = 0 To activeRequest.Items.Length - 1
                    Dim ioseValue As IOSDataClass = activeRequest.Items(i).Value
                    ' A scalar is sent as its element 0. A multi-element value is accepted only
                    ' when its hardware type is Byte and the array is non-empty, and it is then
                    ' sent as a Byte array. Anything else cancels the whole request.
                    If Not ioseValue.HasMultipleElements Then
                        ' Single item
                        values(i) = ioseValue.Value(0, -1)
                    ElseIf ioseValue.ArrayLength > 0 _
                            AndAlso ioseValue.HWDataType = HardwareDataTypeID.Byte Then
                        ' For now, everything (all fields of a bitmask, all bits of a bitmask, arrays, etc.) become a byte array
                        Dim bytes(ioseValue.ArrayLength - 1) As Byte
                        For j As Integer = 0 To ioseValue.ArrayLength - 1
                            Dim b As Byte = 0
                            Try
                                ' CType to Byte throws OverflowException for out-of-range numbers
                                ' such as 256 or -1. That case is reported apart from other
                                ' conversion failures, such as text that is not a number.
                                bytes(j) = CType(ioseValue.Value(j, -1), Byte)
                            Catch ex As OverflowException
                                RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0270", String.Format("Cannot convert value '{0}' to byte. Cancelling request.", ioseValue.Value(j).ToString), _
                                        New String() {"Requestor=" & activeRequest.Requestor, "Index=" & j.ToString, "Queue=" & mQueueName, ex.Message})
                                DirectCast(activeRequest, IRequestInternal).TrySetState(RequestState.Done_CancelledBadSetup)
                                goodToGo = False
                                ' Exit For leaves only the byte loop. The outer loop still visits
                                ' the remaining items and may report them too, but goodToGo stays
                                ' False, so no write is started.
                                Exit For
                            Catch ex As Exception
                                Dim valueText As String = "(Nothing)"
                                If ioseValue.Value(j) IsNot Nothing Then
                                    valueText = ioseValue.Value(j).ToString
                                End If
                                RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0271", String.Format("Cannot convert value '{0}' to byte. Cancelling request.", valueText), _
                                        New String() {"Requestor=" & activeRequest.Requestor, "Index=" & j.ToString, "Queue=" & mQueueName, ex.Message})
                                DirectCast(activeRequest, IRequestInternal).TrySetState(RequestState.Done_CancelledBadSetup)
                                goodToGo = False
                                Exit For
                            End Try
                        Next
                        If goodToGo Then
                            values(i) = bytes
                        End If
                    Else
                        ' For example, a multi-element value whose hardware type is not Byte lands
                        ' here.
                        RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0272", String.Format("Cannot handle request to write {0} '{1}' (non-byte) values for queue '{2}'. Cancelling request.", ioseValue.ArrayLength, ioseValue.HWDataTypeName, mQueueName), _
                            New String() {"Requestor=" & activeRequest.Requestor})
                        goodToGo = False
                        DirectCast(activeRequest, IRequestInternal).TrySetState(RequestState.Done_CancelledBadSetup)
                    End If
                Next
                ' The write is started only when every item converted. Otherwise the request has
                ' already been set to Done_CancelledBadSetup.
                If goodToGo Then
                    mParent.ASCommManager.BeginWriteThreaded(activeRequest, asItems, values, AddressOf ReadOrWriteAsyncCompleteCallback)
                End If
            Else
                ' Any other action type, such as a simulate type, ends the request here without
                ' any IO.
                RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0050", String.Format("Request has an illegal action type ('{0}') for queue '{1}'. Cancelling request.", _
                         activeRequest.ActionType.ToString, mQueueName), New String() {"Requestor=" & activeRequest.Requestor})
                DirectCast(activeRequest, IRequestInternal).TrySetState(RequestState.Done_CancelledBadSetup)
            End If
        End SyncLock

    End Sub

#End Region

#Region " ASComm callback methods "

    ''' <summary>
    ''' Receives the ASComm items, their per-item results and any exception from the threaded read
    ''' or write. The guards below end the request in Done_CancelledAfterIO when the completion
    ''' cannot be matched to the active request, or when the arrays are missing or differ in length.
    ''' A Nothing request is only reported, since there is nothing to set state on.
    ''' </summary>
    Private Sub ReadOrWriteAsyncCompleteCallback(ByVal request As IRequest, ByVal items As Item(), ByVal results As Result(), ByVal rwEx As Exception)

        SyncLock mQueueLockObject
            If request Is Nothing Then
                RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0051", String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}'; request is Nothing.", mQueueName))
                Exit Sub
            End If
            If mActiveRequest Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0052", String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}'; active request is Nothing. Cancelling request '{1}'.", _
                        mQueueName, request.Requestor))
                DirectCast(request, IRequestInternal).TrySetState(RequestState.Done_CancelledAfterIO)
                Exit Sub
            End If
            ' This is a reference comparison, so a late completion for an earlier request is
            ' cancelled instead of overwriting the current one.
            If request IsNot mActiveRequest Then
                RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0053", String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}'; active request '{1}' and completed request '{2}' are different.", _
                        mQueueName, mActiveRequest.Requestor, request.Requestor), New String() {"Requestor=" & mActiveRequest.Requestor})
                DirectCast(request, IRequestInternal).TrySetState(RequestState.Done_CancelledAfterIO)
                Exit Sub
            End If
            If items Is Nothing Then
                RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0054", String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}'; no ASComm items.", mQueueName), _
                        New String() {"Requestor=" & mActiveRequest.Requestor})
                DirectCast(mActiveRequest, IRequestInternal).TrySetState(RequestState.Done_CancelledAfterIO)
                Exit Sub
            End If
            If results Is Nothing Then
                RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0055", String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}'; no ASComm results.", mQueueName), _
                        New String() {"Requestor=" & mActiveRequest.Requestor})
                DirectCast(mActiveRequest, IRequestInternal).TrySetState(RequestState.Done_CancelledAfterIO)
                Exit Sub
            End If
            If items.Length <> results.Length Then
                RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0056", String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}'; items count ({1}) does not equal results count ({2}).", _
                        mQueueName, items.Length, results.Length), New String() {"Requestor=" & mActiveRequest.Requestor})
                DirectCast(mActiveRequest, IRequestInternal).TrySetState(RequestState.Done_CancelledAfterIO)
                Exit Sub
            End If

            Dim noItemFailed As Boolean = True
            Dim allItemsFailed As Boolean = True
            Dim lastErrorMessage As String = Nothing
            Dim lastErrorItem As Integer? = Nothing
            Dim logErrors As Boolean = True
            ' A socket timeout turns off the per-item error messages, so a timed-out device does
            ' not log one error per item. The items still count as failed through their results.
            If rwEx IsNot Nothing Then
                If TypeOf rwEx Is Net.Sockets.SocketException _
                        AndAlso DirectCast(rwEx, Net.Sockets.SocketException).SocketErrorCode = Net.Sockets.SocketError.TimedOut Then
                    logErrors = False
                End If
            End If

            ' One timestamp is shared by every item of this completion.
            Dim completedDate As DateTime = ZZDateMethods.NowLocal
            For i As Integer = 0 To items.Length - 1
                Dim itemSuccess As Boolean = False
                Dim asCommItem As Item = Nothing
                Dim requestItem As IRequestItem = Nothing
                Try
                    ' extract
                    asCommItem = items(i)
                    ' The ASComm item's Tag holds the request item it was created for.
                    requestItem = DirectCast(asCommItem.Tag, IRequestItem)

                    ' check for IO failure
                    If results(i) Is Nothing Then
                        itemSuccess = False
                    Else
                        itemSuccess = results(i).IsOK
                        With results(i)
                            If Not .IsOK Then
                                If logErrors Then
                                    Dim channelText As String = Nothing
                                    ' Channel text is added only when the Tag is an
                                    ' IOSChannelCore.
                                    If TypeOf items(i).Tag Is IOSChannelCore Then
                                        channelText = String.Format(" channel {0}", DirectCast(items(i).Tag, IOSChannelCore).ChannelID.ToString)
                                    End If
                                    Dim errorMessage As String = String.Format("{0}; {1}; {2}", .EvArgs.Category.ToString, .EvArgs.ErrorCode.ToString, .EvArgs.Message)
                                    ' Repeats of the previous logged error are shortened to "(same
                                    ' error)". For example, three items failing with the same
                                    ' category, code and message log the text once and "(same
                                    ' error)" twice. Only the last distinct message is remembered,
                                    ' so errors A, B, A are each logged in full.
                                    If String.Compare(errorMessage, lastErrorMessage) = 0 Then
                                        errorMessage = "(same error)"
                                    Else
                                        lastErrorMessage = errorMessage
                                    End If
                                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0057", String.Format("    '{0}' failed for '{1}'{2} on device '{3}'. {4}", _
                                             mActiveRequest.ActionType.ToString, items(i).HWTagName, channelText, mActiveRequest.DeviceID, errorMessage))
                                End If
                            End If
                        End With
                    End If

                    ' update channel values
                    If itemSuccess Then
                        ' Update channels with values
                        Select Case mActiveRequest.ActionType
                            ' All three read kinds copy values back the same way. For writes,
                            ' nothing is copied back.
                            Case RequestActionType.Read, RequestActionType.ReadMulti, RequestActionType.ReadHDR
                                ' Make sure there's a request item, and also update IOSChannel with value
                                If HardwareDataTypeFunctions.IsHardwareDataTypeIDaUDT(requestItem.HWDataType) Then
                                    RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0058", String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}'; UDTs are not supported yet.", mQueueName), _
                                            New String() {"Requestor=" & mActiveRequest.Requestor})
                                    itemSuccess = False
                                ElseIf requestItem.DASDataType = HardwareDataTypeID.Astring Then
                                    Try
                                        Dim bytes(asCommItem.Elements - 1) As Byte
                                        Dim stringLength As Integer = asCommItem.Elements
                                        For j As Integer = 0 To asCommItem.Elements - 1
                                            bytes(j) = CType(DirectCast(asCommItem.Values, Object())(j), Byte)
                                            If bytes(j) = 0 Then
                                                stringLength = j
                                                Exit For
                                            End If
                                        Next
                                        requestItem.Value.Value(0) = System.Text.Encoding.ASCII.GetString(bytes, 0, stringLength)
                                    Catch ex As Exception
                                        RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0060", _
                                                String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}' (Requestor={1}).", mQueueName, mActiveRequest.Requestor), _
                                                ex)
                                        itemSuccess = False
                                    End Try
                                Else
                                    ' Sanity check...make sure that the IRequestItem.Value.Elements is equal to the ASComm.Item.Element
                                    If asCommItem.Elements <> requestItem.Value.ArrayLength Then
                                        RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0059", _
                                                String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}'; ASComm Item.Elements ({1}) does not equal IRequestItem.Value.ArrayLength ({2}).", _
                                                        mQueueName, asCommItem.Elements, requestItem.Value.ArrayLength), _
                                                        New String() {"Requestor=" & mActiveRequest.Requestor})
                                        itemSuccess = False
                                    Else
                                        For j As Integer = 0 To asCommItem.Elements - 1
                                            Try
                                                ' A failing element marks the item failed, but the
                                                ' loop still tries the remaining elements.
                                                requestItem.Value.Value(j) = DirectCast(asCommItem.Values, Object())(j)
                                            Catch ex As Exception
                                                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0060", _
                                                        String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}' (i={1},j={2},Requestor={3}).", mQueueName, i, j, mActiveRequest.Requestor), _
                                                        ex)
                                                itemSuccess = False
                                            End Try
                                        Next
                                    End If
                                End If
                            ' Writes need no value handling; their success comes from the result
                            ' alone.
                            Case Else
                        End Select
                    End If
                Catch ex As Exception
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0061", _
                            String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}' (i={1},Requestor={2}).", mQueueName, i, mActiveRequest.Requestor), _
                            ex)
                    itemSuccess = False
                End Try

                ' OnRequestComplete runs outside the first Try, so items that failed during value
                ' handling are still notified. It is skipped only when the item or its Tag could
                ' not be extracted.
                Try
                    If asCommItem IsNot Nothing AndAlso requestItem IsNot Nothing Then
                        requestItem.OnRequestComplete(completedDate, itemSuccess)
                    End If
                Catch ex As Exception
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0062", _
                            String.Format("Cannot process ReadOrWriteAsyncCompleteCallback for queue '{0}' (i={1},Requestor={2}).", mQueueName, i, mActiveRequest.Requestor), _
                            ex)
                End Try
                ' The two flags start True and are cleared by the first failing item and the first
                ' succeeding item respectively.
                If Not itemSuccess AndAlso noItemFailed Then
                    noItemFailed = False
                End If
                If itemSuccess AndAlso allItemsFailed Then
                    allItemsFailed = False
                End If
            Next

            ' For example, 3 items with 2 OK give Done_IOFailedPartial. An empty items array
            ' leaves both flags True and gives Done_IOFailed, because allItemsFailed is checked
            ' first.
            If allItemsFailed Then
                DirectCast(mActiveRequest, IRequestInternal).TrySetState(RequestState.Done_IOFailed)
            ElseIf noItemFailed Then
                DirectCast(mActiveRequest, IRequestInternal).TrySetState(RequestState.Done_Success)
            Else
                DirectCast(mActiveRequest, IRequestInternal).TrySetState(RequestState.Done_IOFailedPartial)
            End If

        End SyncLock

    End Sub

#End Region

End Class
