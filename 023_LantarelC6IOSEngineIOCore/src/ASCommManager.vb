#Region "Imports"

Imports System.Threading
Imports Lantarel.C6.Messages
Imports Lantarel.C6.IOS.DataObjects
Imports AutomatedSolutions

#End Region

''' <summary>
''' Manages the Automated Solutions ASComm components; everything about ASComm should be 
''' managed by this class. 
''' </summary>
''' <remarks>
''' Callbacks-
''' **************************************************************************************
''' NOTE: Callbacks are invoked from a thread other than the UI thread; any Windows forms that are 
'''       updated in callbacks or any methods called from callbacks must be thread-safe.
'''       See article regarding thread safety in Windows forms:
'''       http://msdn.microsoft.com/en-us/library/ms171728(v=VS.80).aspx
''' **************************************************************************************
''' All callbacks are failsafe; that is, any exceptions within the callback methods are caught and
''' processed by calling methods within this class.
''' </remarks>
Public Class ASCommManager
    Implements IDisposable

#Region "Member variables and definitions - Setup"

    Protected mParent As IOSMainCore
    ''' <summary>
    ''' Nothing until Setup runs. The simulation members and Dispose use it directly.
    ''' </summary>
    Protected mASComm As Win.Comm.ASComm
    ''' <summary>
    ''' Keyed by DeviceID and filled only during Setup. Every Begin method rejects a request
    ''' whose DeviceID is not present here.
    ''' </summary>
    Protected mASCommDeviceDictionary As New Dictionary(Of Integer, Win.Comm.Device)

#End Region

#Region "Setup Methods"

    <DebuggerStepThrough()> _
    Friend Sub New(ByVal parent As IOSMainCore)
        mParent = parent
    End Sub

    ''' <summary>
    ''' Called once during initialization to create the ASComm component and all necessary channels and devices
    ''' </summary>
    ''' <returns>TRUE if successful. FALSE if any failure.</returns>
    ''' <remarks></remarks>
    Friend Function Setup() As Boolean

        Try
            mASComm = New Win.Comm.ASComm()
        Catch ex2 As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0133", "Cannot create Automated Solutions ASComm instance", ex2)
            Return False
        End Try

        ' Channel and device setup runs only after the ASComm instance exists. If creation
        ' fails above, nothing else is configured.
        Return Setup_ASCommChannelsAndDevices()

    End Function

    ''' <summary>
    ''' Builds at most one channel per channel label and one device per ASComm-capable IOS
    ''' device. A failure for one device is reported and the loop continues with the others. The
    ''' result is False if any device failed.
    ''' </summary>
    Private Function Setup_ASCommChannelsAndDevices() As Boolean

        Dim success As Boolean = True
        Dim channelDictionary As New Dictionary(Of String, Win.Comm.Channel)   ' key is channel label, value is channel object
        Dim asCommChannel As Win.Comm.Channel
        Dim asCommDevice As Win.Comm.Device

        'First configure ASCommManager with Channel Objects
        For Each iosdevice As IDeviceInfoForASComm In mParent.DevicesManager.Devices.Values

            'Exclude all devices that don't use ASComm
            If Not iosdevice.UsesASComm Then Continue For

            Dim channelLabel As String = iosdevice.ChannelLabel
            asCommChannel = Nothing
            If Not channelDictionary.TryGetValue(channelLabel, asCommChannel) Then

                ' The channel type comes from the PLC type of the first device seen with this
                ' channel label. Later devices with the same label reuse that channel whatever
                ' their own PLC type is.
                Select Case iosdevice.IOSDevice.PLCType

                    Case "GEPAC", "GESERIES90"
                        Try
                            Dim newChannel As New Win.Comm.GE.SRTP.Channel()
                            DirectCast(newChannel, Win.Comm.Channel).Label = channelLabel
                            asCommChannel = newChannel
                            mASComm.Channels.Add(asCommChannel)
                            ' The channel is registered under its label only after it has been
                            ' added to ASComm, so a failed creation leaves no entry and the
                            ' next device with this label tries again.
                            channelDictionary.Add(channelLabel, asCommChannel)
                        Catch ex2 As Exception
                            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0134", "Cannot create Automated Solutions GE.SRTP.Channel instance", ex2)
                            success = False
                        End Try

                    Case Else
                        RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0135", String.Format("Unrecognized PLC type '{0}'", iosdevice.IOSDevice.PLCType))
                        success = False
                End Select

                'Subscribe to the ASComm channel error event if the channel is valid
                If asCommChannel IsNot Nothing Then
                    ' The handler is attached only when the channel is first created, so each
                    ' channel is subscribed once no matter how many devices share its label.
                    AddHandler asCommChannel.Error, AddressOf OnASCommChannelError
                End If

            End If

            'If we have a valid channel, create the device and add it to both the ASComm channel and our dictionary of ASComm devices
            If asCommChannel IsNot Nothing Then
                ' Reset on every pass so a device whose creation fails is not confused with
                ' the previous device's object, which would otherwise be subscribed or added
                ' again.
                asCommDevice = Nothing
                Select Case iosdevice.IOSDevice.PLCType
                    Case "GEPAC"
                        Dim newDevice As Win.Comm.GE.Device
                        Try
                            newDevice = New Win.Comm.GE.Device(iosdevice.DeviceRoutePath, Win.Comm.GE.Model.GE_PACSystems, iosdevice.DeviceTimeoutConnect, iosdevice.DeviceTimeoutTransaction)
                            DirectCast(newDevice, Win.Comm.Device).Label = iosdevice.DeviceLabel
                            DirectCast(newDevice, Win.Comm.Device).Description = iosdevice.DeviceDescription
                            DirectCast(newDevice, Win.Comm.Device).Tag = iosdevice.IOSDevice
                            asCommDevice = newDevice
                            asCommChannel.Devices.Add(asCommDevice)
                            ' Set only after the device has been added to the channel, so a
                            ' device that failed creation keeps no ASComm device reference.
                            iosdevice.ASDevice = asCommDevice
                        Catch ex1 As Exception
                            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0137", "Cannot create Automated Solutions GE.Device instance", ex1)
                            success = False
                        End Try

                    Case "GESERIES90"
                        Dim newDevice As Win.Comm.GE.Device
                        Try
                            newDevice = New Win.Comm.GE.Device(iosdevice.DeviceRoutePath, Win.Comm.GE.Model.GE_Series90, iosdevice.DeviceTimeoutConnect, iosdevice.DeviceTimeoutTransaction)
                            DirectCast(newDevice, Win.Comm.Device).Label = iosdevice.DeviceLabel
                            DirectCast(newDevice, Win.Comm.Device).Description = iosdevice.DeviceDescription
                            DirectCast(newDevice, Win.Comm.Device).Tag = iosdevice.IOSDevice
                            asCommDevice = newDevice
                            asCommChannel.Devices.Add(asCommDevice)
                            iosdevice.ASDevice = asCommDevice
                        Catch ex0 As Exception
                            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0138", "Cannot create Automated Solutions GE.Device instance", ex0)
                            success = False
                        End Try

                    ' This branch is reached only when a channel already exists for this
                    ' label, because an unrecognized type never creates a channel. For
                    ' example, a GEPAC device creates channel "A", and a later device on "A"
                    ' has an unrecognized type.
                    Case Else
                        RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0139", String.Format("Unrecognized PLC type '{0}'", iosdevice.IOSDevice.PLCType))
                        Debug.Assert(False, "[C6IOSCORE-0140]")
                        success = False
                End Select

                'Subscribe to the ASComm device error event if the device is valid
                If asCommDevice IsNot Nothing Then
                    AddHandler asCommDevice.Error, AddressOf OnASCommDeviceError
                End If
                ' Add throws on a duplicate DeviceID. It is outside any Try, so the exception
                ' escapes Setup and the remaining devices are not configured. DeviceIDs must
                ' be unique among ASComm devices.
                If asCommDevice IsNot Nothing Then mASCommDeviceDictionary.Add(iosdevice.DeviceID, asCommDevice)

            End If

        Next

        Return success

    End Function

    ''' <summary>
    ''' Handle ASCommChannel error events
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnASCommChannelError(sender As Object, e As Win.Comm.ChannelEventArgs)

        ' The cast holds because this handler is attached only to channel Error events.
        RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0141", String.Format("Error on ASComm Channel '{0}': {1}; {2}; {3}", DirectCast(sender, Win.Comm.Channel).Label, e.Category.ToString, e.ErrorCode.ToString, e.Message))

    End Sub

    ''' <summary>
    ''' Handle ASCommDevice error events
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnASCommDeviceError(sender As Object, e As Win.Comm.DeviceEventArgs)

        ' Device error events that carry a Success code are ignored, so only real failures are
        ' reported.
        If e.ErrorCode = Win.Comm.DeviceEventArgs.ErrorCodes.Success Then Exit Sub

        ' The cast holds because this handler is attached only to device Error events.
        RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0142", String.Format("Error on ASComm Device '{0}': {1}; {2}; {3}", DirectCast(sender, Win.Comm.Device).Label, e.Category.ToString, e.ErrorCode.ToString, e.Message))

    End Sub


#End Region

#Region "ASCommItem creation"

    ''' <summary>
    ''' Creates an ASComm Item
    ''' </summary>
    ''' <param name="device">The device that the item applies to</param>
    ''' <param name="requestItem">The IO request item to be translated into an ASComm Item</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function CreateASCommItem(ByVal device As IOSDeviceCore, ByVal requestItem As IRequestItem) As Win.Comm.Item

        Dim vSuccess As Boolean = True

        Select Case device.DriverName

            Case "ASABTCP"
                Select Case device.PLCType

                    Case "CLX"
                        Select Case requestItem.HWDataType
                            Case HardwareDataTypeID.DoubleInteger, HardwareDataTypeID.DoubleWord
                                ' DoubleWord shares the DInt mapping and Word shares Int.
                                ' String, packed-string and packed-byte types all use
                                ' TagType.Other.
                                Return New Win.Comm.AB.Logix.Item(requestItem.HWAddress, requestItem.HWQty, Win.Comm.AB.Logix.TagType.DInt)
                            Case HardwareDataTypeID.SinglePrecision
                                Return New Win.Comm.AB.Logix.Item(requestItem.HWAddress, requestItem.HWQty, Win.Comm.AB.Logix.TagType.Real)
                            Case HardwareDataTypeID.SingleInteger, HardwareDataTypeID.Word
                                Return New Win.Comm.AB.Logix.Item(requestItem.HWAddress, requestItem.HWQty, Win.Comm.AB.Logix.TagType.Int)
                            Case HardwareDataTypeID.Bool
                                Return New Win.Comm.AB.Logix.Item(requestItem.HWAddress, requestItem.HWQty, Win.Comm.AB.Logix.TagType.BoolArray)
                            Case HardwareDataTypeID.StringType
                                Return New Win.Comm.AB.Logix.Item(requestItem.HWAddress, requestItem.HWQty, Win.Comm.AB.Logix.TagType.Other)
                            Case HardwareDataTypeID.PackedString
                                Return New Win.Comm.AB.Logix.Item(requestItem.HWAddress, requestItem.HWQty, Win.Comm.AB.Logix.TagType.Other)
                            Case HardwareDataTypeID.PackedBytes8_3Val
                                Return New Win.Comm.AB.Logix.Item(requestItem.HWAddress, requestItem.HWQty, Win.Comm.AB.Logix.TagType.Other)
                            Case Else
                                vSuccess = False
                                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0260", String.Format("Unrecognized data type '{0}' for driver '{1}' with PLC type '{2}'.", HardwareDataTypeFunctions.GetHardwareDataTypeNameForID(requestItem.HWDataType), device.DriverName, device.PLCType), _
                                          "Channel " & requestItem.ChannelID.ToString, requestItem.HWAddress)
                        End Select

                    Case "PLC5", "SLC5", "MLX"
                        Select Case requestItem.HWDataType
                            ' Legacy items get no tag type, and only these four data types are
                            ' accepted for PLC5, SLC5 and MLX.
                            Case HardwareDataTypeID.Bool, HardwareDataTypeID.SingleInteger, HardwareDataTypeID.DoubleInteger, HardwareDataTypeID.SinglePrecision
                                Return New Win.Comm.AB.Legacy.Item(requestItem.HWAddress, requestItem.HWQty)
                            Case Else
                                vSuccess = False
                                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0261", String.Format("Unrecognized data type '{0}' for driver '{1}' with PLC type '{2}'.", HardwareDataTypeFunctions.GetHardwareDataTypeNameForID(requestItem.HWDataType), device.DriverName, device.PLCType), _
                                          "Channel " & requestItem.ChannelID.ToString, requestItem.HWAddress)
                        End Select

                    Case Else
                        vSuccess = False
                        RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0262", String.Format("Unrecognized PLC type '{0}' for driver '{1}'.", device.PLCType, device.DriverName), _
                                          "Channel " & requestItem.ChannelID.ToString, requestItem.HWAddress)

                End Select

            Case "ASGESRTP"
                Select Case requestItem.HWDataType

                    Case HardwareDataTypeID.SingleInteger, HardwareDataTypeID.DoubleInteger, HardwareDataTypeID.SinglePrecision
                        Return New Win.Comm.GE.Item(requestItem.HWAddress, requestItem.HWQty, Win.Comm.GE.DataType.R2_Floating_Point)

                    Case HardwareDataTypeID.PackedString
                        Return New Win.Comm.GE.Item(requestItem.HWAddress, requestItem.HWQty, Win.Comm.GE.DataType.R5_Packed_ASCII)

                    Case HardwareDataTypeID.Bool
                        Return New Win.Comm.GE.Item(requestItem.HWAddress, requestItem.HWQty, Win.Comm.GE.DataType.I6_Discrete_Input)

                    Case HardwareDataTypeID.PackedBytes8_3Val
                        ' HWQty is not used for packed-byte types. The length is fixed by the
                        ' type: 16, 24 or 48, read from the address with ".DATA" appended. For
                        ' example, address "X" becomes "X.DATA".
                        Return New Win.Comm.GE.Item(requestItem.HWAddress & ".DATA", 16)

                    Case HardwareDataTypeID.PackedBytes12_7Val
                        Return New Win.Comm.GE.Item(requestItem.HWAddress & ".DATA", 24)

                    Case HardwareDataTypeID.PackedBytes23_15Val
                        Return New Win.Comm.GE.Item(requestItem.HWAddress & ".DATA", 48)

                    Case Else
                        vSuccess = False
                        RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0143", String.Format("Unrecognized data type '{0}' for driver '{1}'.", HardwareDataTypeFunctions.GetHardwareDataTypeNameForID(requestItem.HWDataType), device.DriverName), _
                                          "Channel " & requestItem.ChannelID.ToString, requestItem.HWAddress)

                End Select

            Case Else
                Debug.Assert(False, "[C6IOSCORE-0144]")

        End Select

        ' Reached for every unsupported driver, PLC type or data type combination, so callers
        ' must check for Nothing. For an unknown driver only the debug assertion fires and no
        ' message is raised.
        Return Nothing

    End Function

#End Region

#Region "Other public methods - Simulation mode"

    ''' <summary>
    ''' Indicates whether or not any ASComm device is in simulation mode.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsAnyASCommDeviceInSimulationMode() As Boolean
        <DebuggerStepThrough()> _
        Get
            ' Requires Setup to have created mASComm. Returns at the first simulating device,
            ' and returns False when there are no channels or devices.
            For Each asCommChannel As Win.Comm.Channel In mASComm.Channels
                For Each asCommDevice As Win.Comm.Device In asCommChannel.Devices
                    If asCommDevice.Simulate Then Return True
                Next
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Sets the simulation mode for all devices
    ''' </summary>
    ''' <param name="simulate">TRUE: enable simulation mode; FALSE: disable simulation mode</param>
    ''' <remarks></remarks>
    Public Sub SetSimulationModeForAllASCommDevices(ByVal simulate As Boolean)

        For Each asCommChannel As Win.Comm.Channel In mASComm.Channels
            For Each asCommDevice As Win.Comm.Device In asCommChannel.Devices
                ' Xor is true only when the current mode differs from the requested one, so
                ' devices already in that mode are not written. Every device reports its mode
                ' afterwards, whether or not it changed.
                If simulate Xor asCommDevice.Simulate Then asCommDevice.Simulate = simulate
                If asCommDevice.Simulate Then
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0145", String.Format("ASComm device '{0}' is in simulation mode.", asCommDevice.Label))
                Else
                    RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0146", String.Format("ASComm device '{0}' is in polling mode.", asCommDevice.Label))
                End If
            Next
        Next

    End Sub

#End Region

#Region "ASComm interface - Read - Asynchronous"

    ''' <summary>
    ''' Method to be invoked when a read or write operation completes
    ''' </summary>
    Friend Delegate Sub ReadOrWriteAsyncCompleteCallback(ByVal request As IRequest, ByVal items() As Win.Comm.Item, ByVal results() As Win.Comm.Result, ByVal ex As Exception)

    ''' <summary>
    ''' Begins an ASComm asynchronous read operation
    ''' </summary>
    ''' <param name="request">Request object</param>
    ''' <param name="items">Array of ASComm items to be read</param>
    ''' <param name="callback">Method to be invoked when asynchronous operation completes</param>
    ''' <returns></returns>
    ''' <remarks>This method signals the Request object to start the read operation and stores it in the request's async state. The callback is invoked when
    ''' the asynchronous read operation is complete or when an exception occurs. Even if the request is in an error state, the callback is invoked. The data
    ''' read is specific to the read operation; it is not related to data that was previously read and stored in the memory database.</remarks>
    <Obsolete("Do not use. Per Automated Solutions tech support, Device.BeginRead has a known problem.")> _
    Friend Function BeginReadAsync(ByVal request As IRequest, ByVal items() As Win.Comm.Item, ByVal callback As ReadOrWriteAsyncCompleteCallback) As Boolean

        Try

            Debug.Assert(callback IsNot Nothing, "[C6IOSCORE-0147] Callback should not be Nothing.")

            'Make sure request is not Nothing
            If request Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0148", "Request cannot be Nothing.")
                Return False
            End If

            'Make sure the device is recognized
            Dim asCommDevice As Win.Comm.Device = Nothing
            If Not mASCommDeviceDictionary.TryGetValue(request.DeviceID, asCommDevice) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0149", String.Format("Device '{0}' is not recognized by ASCommManager; cannot begin read.", request.DeviceID))
                Return False
            End If

            'Make sure items were specified
            If items Is Nothing OrElse items.Length = 0 Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0150", String.Format("No items were specified; cannot begin read for device '{0}'.", request.DeviceID))
                Return False
            End If

            'Change the state of the request to signal the start of ASComm read operations
            If Not DirectCast(request, IRequestInternal).TrySetState(RequestState.InProcess_WaitingForIOResponse) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0151", String.Format("Cannot start read; cannot change request state from '{0}' to '{1}'.", request.State.ToString, RequestState.InProcess_WaitingForIOResponse.ToString), "Requestor=" & request.Requestor)
                Return False
            End If

            'An ASComm Result() is required for the Device.BeginRead parameters even though we don't use it here; simply pass a valid reference to the parameter.
            Dim newResults() As Win.Comm.Result = Nothing
            ' BeginRead gets this instance as its state object, and
            ' ASCommAsyncReadCompleteCallback casts it back from ar.AsyncState.
            Dim args As New AsyncArgsClass(request, asCommDevice, items, callback)   'pack the arguments for the asynchronous read; they will be unpacked in the callback method
            'Call Device.BeginRead with callback ASCommAsyncReadCompleteCallback
            Try
                asCommDevice.BeginRead(items, newResults, AddressOf ASCommAsyncReadCompleteCallback, args)
            Catch ex As Exception
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0152", String.Format("Device.BeginRead failed for device '{0}'.", request.DeviceID), ex)
                Return False
            End Try

            Return True

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0153", "ASCommManager.BeginReadAsync failed.", ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Callback method that receives control when Device.BeginRead returns
    ''' </summary>
    ''' <param name="ar">IAsyncResult object</param>
    ''' <remarks></remarks>
    Private Sub ASCommAsyncReadCompleteCallback(ByVal ar As IAsyncResult)

        Try

            Dim args As AsyncArgsClass = DirectCast(ar.AsyncState, AsyncArgsClass)  'retrieve the asynchronous read parameters from the IAsyncResult object
            ' One slot per item, so results(i) lines up with items(i) when passed to the
            ' callback.
            Dim results(args.Items.Length - 1) As Win.Comm.Result
            Dim isError As Boolean = False
            Dim ex As Exception = Nothing

            'Check state of request
            If Not DirectCast(args.Request, IRequestInternal).TrySetState(RequestState.InProcess_GettingIOResults) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0154", String.Format("Cannot process read results; cannot change request state from '{0}' to '{1}'.", args.Request.State.ToString, RequestState.InProcess_GettingIOResults.ToString), "Requestor=" & args.Request.Requestor)
                isError = True
            End If

            'Complete the asynchronous ASComm read operation 
            Try
                ' EndRead still runs when the state change above failed, so the pending
                ' asynchronous read is completed either way. Only the callback is withheld.
                args.Device.EndRead(results, ar)
            Catch ex0 As Win.Comm.DeviceException
                ex = ex0
                ' A DeviceException carrying Success logs nothing, but the exception is still
                ' passed to the callback through ex.
                Select Case ex0.ErrorCode
                    Case Win.Comm.DeviceEventArgs.ErrorCodes.Success
                        'No error
                    Case Else
                        'One or more items could not be read
                        For i As Integer = 0 To args.Items.Length - 1
                            If results(i) Is Nothing Then
                                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0155", String.Format("Could not read '{1}' on device {2}. Additional items for requestor '{0}' may also have failed.", args.Request.Requestor, args.Items(i).HWTagName, args.Request.DeviceID))
                            Else
                                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0156", String.Format("Could not read '{1}' on device {2}. Additional items for requestor '{0}' may also have failed.", args.Request.Requestor, args.Items(i).HWTagName, args.Request.DeviceID))
                                Exit For
                            End If
                        Next
                        RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0157", String.Format("Error reading one or more items for requestor '{0}' on device {1}.", args.Request.Requestor, args.Request.DeviceID))
                End Select
            Catch ex1 As Exception
                ex = ex1
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0158", String.Format("Device.EndRead failed for device '{0}'; Requestor='{1}'.", args.Request.DeviceID, args.Request.Requestor), ex1)
            End Try

            'Invoke callback
            If Not isError AndAlso args.Callback IsNot Nothing Then args.Callback(args.Request, args.Items, results, ex)

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0159", "ASCommManager.ASCommAsyncReadCompleteCallback failed.", ex)
        End Try

    End Sub

#End Region

#Region "ASComm interface - Write - Asynchronous"

    ''' <summary>
    ''' Begins an ASComm asynchronous write operation
    ''' </summary>
    ''' <param name="request">Request object</param>
    ''' <param name="items">Array of ASComm items to be written</param>
    ''' <param name="valuesToWrite">Array of values to be written</param>
    ''' <param name="callback">Method to be invoked when asynchronous operation completes</param>
    ''' <returns></returns>
    ''' <remarks>This method signals the Request object to start the write operation and stores it in the request's async state. The callback is 
    ''' invoked when the asynchronous write operation is complete or when an exception occurs. Even if the request is in an error state, the callback 
    ''' is invoked. The data written is specific to the write operation; it is not related to data that is stored in the memory database.</remarks>
    <Obsolete("Do not use. Per Automated Solutions tech support, Device.BeginWrite has a known problem.")> _
    Friend Function BeginWriteAsync(ByVal request As IRequest, ByVal items() As Win.Comm.Item, ByVal valuesToWrite() As Object, ByVal callback As ReadOrWriteAsyncCompleteCallback) As Boolean

        Try

            Debug.Assert(callback IsNot Nothing, "[C6IOSCORE-0160] Callback should not be Nothing")

            'Make sure request is not Nothing
            If request Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0161", "Request cannot be Nothing.")
                Return False
            End If

            'Make sure the device is recognized
            Dim asCommDevice As Win.Comm.Device = Nothing
            If Not mASCommDeviceDictionary.TryGetValue(request.DeviceID, asCommDevice) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0162", String.Format("Device '{0}' is not recognized by ASCommManager; cannot begin write.", request.DeviceID))
                Return False
            End If

            'Make sure items were specified
            If items Is Nothing OrElse items.Length = 0 Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0163", String.Format("No items were specified; cannot begin write for device '{0}'.", request.DeviceID))
                Return False
            End If

            'Make sure values were specified
            If valuesToWrite Is Nothing OrElse valuesToWrite.Length = 0 Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0164", String.Format("No values were specified; cannot begin write for device '{0}'.", request.DeviceID))
                Return False
            End If

            'Make sure the number of items matches the number of values
            If items.Length <> valuesToWrite.Length Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0165", String.Format("Number of items ({1}) does not match number of values({2}); cannot begin write for device '{0}'.", request.DeviceID, items.Length, valuesToWrite.Length))
                Return False
            End If

            'Change the state of the request to signal the start of ASComm write operations
            If Not DirectCast(request, IRequestInternal).TrySetState(RequestState.InProcess_WaitingForIOResponse) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0166", String.Format("Cannot start write; cannot change request state from '{0}' to '{1}'.", request.State.ToString, RequestState.InProcess_WaitingForIOResponse.ToString), "Requestor=" & request.Requestor)
                Return False
            End If

            'An ASComm Result() is required for the Device.BeginWrite parameters even though we don't use it here; simply pass a valid reference to the parameter.
            Dim newResults() As Win.Comm.Result = Nothing
            ' BeginWrite gets this instance as its state object, and
            ' ASCommAsyncWriteCompleteCallback casts it back from ar.AsyncState.
            Dim args As New AsyncArgsClass(request, asCommDevice, items, callback)   'pack the arguments for the asynchronous write; they will be unpacked in the callback method
            'Call Device.BeginWrite with callback ASCommAsyncWriteCompleteCallback
            Try
                asCommDevice.BeginWrite(items, valuesToWrite, newResults, AddressOf ASCommAsyncWriteCompleteCallback, args)
            Catch ex As Exception
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0167", String.Format("Device.BeginWrite failed for device '{0}'.", request.DeviceID), ex)
                Return False
            End Try

            Return True

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0168", "ASCommManager.BeginWriteAsync failed.", ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Callback method that receives control when Device.BeginWrite returns
    ''' </summary>
    ''' <param name="ar">IAsyncResult object</param>
    ''' <remarks></remarks>
    Private Sub ASCommAsyncWriteCompleteCallback(ByVal ar As IAsyncResult)

        Try

            Dim args As AsyncArgsClass = DirectCast(ar.AsyncState, AsyncArgsClass)  'retrieve the asynchronous write parameters from the IAsyncResult object
            ' One slot per item, so results(i) lines up with items(i) when passed to the
            ' callback.
            Dim results(args.Items.Length - 1) As Win.Comm.Result
            Dim isError As Boolean = False
            Dim ex As Exception = Nothing

            'Check state of request
            If Not DirectCast(args.Request, IRequestInternal).TrySetState(RequestState.InProcess_GettingIOResults) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0169", String.Format("Cannot process write results; cannot change request state from '{0}' to '{1}'.", args.Request.State.ToString, RequestState.InProcess_GettingIOResults.ToString), "Requestor=" & args.Request.Requestor)
                isError = True
            End If

            'Complete the asynchronous ASComm write operation 
            Try
                args.Device.EndWrite(results, ar)
            Catch ex1 As Exception
                ex = ex1
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0170", String.Format("Device.EndWrite failed for device '{0}'.", args.Request.DeviceID), ex1)
            End Try

            'Invoke callback
            If Not isError AndAlso args.Callback IsNot Nothing Then args.Callback(args.Request, args.Items, results, ex)

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0171", "ASCommManager.ASCommAsyncWriteCompleteCallback failed.", ex)
        End Try

    End Sub

#End Region

#Region "ASComm interface - Read - Multithreaded"

    ''' <summary>
    ''' Validates the request, device and items on the caller's thread, then hands the read to a
    ''' new worker thread. Returns False without starting a thread when validation fails.
    ''' </summary>
    Friend Function BeginReadThreaded(ByVal request As IRequest, ByVal items() As Win.Comm.Item, ByVal callback As ReadOrWriteAsyncCompleteCallback) As Boolean

        Try

            Debug.Assert(callback IsNot Nothing, "[C6IOSCORE-0172] Callback should not be Nothing.")

            'Make sure request is not Nothing
            If request Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0173", "Request cannot be Nothing.")
                Return False
            End If

            'Make sure the device is recognized
            Dim asCommDevice As Win.Comm.Device = Nothing
            If Not mASCommDeviceDictionary.TryGetValue(request.DeviceID, asCommDevice) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0174", String.Format("Device '{0}' is not recognized by ASCommManager; cannot begin read.", request.DeviceID))
                Return False
            End If

            'Make sure item was specified
            If items Is Nothing OrElse items.Length = 0 Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0175", String.Format("No items were specified; cannot begin read for device '{0}'.", request.DeviceID))
                Return False
            End If

            Dim args As New AsyncArgsClass(request, asCommDevice, items, callback)   'pack the arguments for the read; they will be unpacked in the worker thread
            ' A new dedicated thread is started for each request. It is a foreground thread by
            ' default, so it keeps the process alive until the read and callback finish.
            Dim readThread As New Thread(AddressOf ReadOnWorkerThread)
            readThread.Start(args)

            ' True means only that the worker thread was started. The outcome of the read
            ' arrives through the callback.
            Return True

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0176", "ASCommManager.BeginReadThreaded failed.", ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs on the worker thread. It moves the request to WaitingForIOResponse, performs the
    ''' blocking read, moves it to GettingIOResults, and then invokes the callback on this same
    ''' thread. If either state change is refused, no callback is made.
    ''' </summary>
    Private Sub ReadOnWorkerThread(ByVal args As Object)

        Try

            Debug.Assert(TypeOf args Is AsyncArgsClass, "[C6IOSCORE-0177]")
            Dim myargs As AsyncArgsClass = DirectCast(args, AsyncArgsClass)  'retrieve the asynchronous read parameters from the object
            ' One slot per item, so results(i) lines up with items(i) when passed to the
            ' callback.
            Dim results(myargs.Items.Length - 1) As Win.Comm.Result
            Dim ex As Exception = Nothing

            'Change the state of the request to signal the start of ASComm read operations
            If Not DirectCast(myargs.Request, IRequestInternal).TrySetState(RequestState.InProcess_WaitingForIOResponse) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0178", String.Format("Cannot start read; cannot change request state from '{0}' to '{1}'.", myargs.Request.State.ToString, RequestState.InProcess_WaitingForIOResponse.ToString), "Requestor=" & myargs.Request.Requestor)
                'Do not call the callback because no operation was carried out
                Exit Sub
            End If

            Try
                'Do the ASComm read (the actual ASComm transaction)
                myargs.Device.Read(myargs.Items, results)
            Catch ex0 As Win.Comm.ChannelException
                ex = ex0
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0179", String.Format("Device.Read failed for '{0}' on device '{1}'. {2}; {3}; {4}", myargs.Request.Requestor, myargs.Request.DeviceID, ex0.Category.ToString, ex0.ErrorCode.ToString, ex0.Message))
            Catch ex0 As Win.Comm.DeviceException
                ex = ex0
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0180", String.Format("Device.Read failed for '{0}' on device '{1}'. {2}; {3}; {4}", myargs.Request.Requestor, myargs.Request.DeviceID, ex0.Category.ToString, ex0.ErrorCode.ToString, ex0.Message))
            Catch ex0 As Net.Sockets.SocketException
                ex = ex0
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0181", String.Format("Device.Read failed for '{0}' on device '{1}'. {2}", myargs.Request.Requestor, myargs.Request.DeviceID, ex0.Message), _
                           "ErrorCode=" & ex0.ErrorCode, _
                           "NativeErrorCode=0x" & ex0.NativeErrorCode.ToString("X"), _
                           "SocketErrorCode=" & ex0.SocketErrorCode.ToString)
                ' Only socket and unexpected failures clear the results. After a
                ' ChannelException or DeviceException the results stay as Read left them, so
                ' per-item outcomes of a partial read reach the callback.
                ClearResults(results)
            Catch ex1 As Exception
                ex = ex1
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0182", String.Format("Device.Read failed for '{0}' on device '{1}'.", myargs.Request.Requestor, myargs.Request.DeviceID), ex1)
                ClearResults(results)
            End Try

            'Check state of request
            If Not DirectCast(myargs.Request, IRequestInternal).TrySetState(RequestState.InProcess_GettingIOResults) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0183", String.Format("Cannot process read results; cannot change request state from '{0}' to '{1}'.", myargs.Request.State.ToString, RequestState.InProcess_GettingIOResults.ToString), "Requestor=" & myargs.Request.Requestor)
                'Do not call the callback because no operation was carried out
                Exit Sub
            End If

            'Do the async callback
            If myargs.Callback IsNot Nothing Then myargs.Callback(myargs.Request, myargs.Items, results, ex)

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0184", "ASCommManager.ReadOnWorkerThread failed.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Entries that report IsOK are set to Nothing, and entries that are Nothing or not OK are
    ''' kept. After a failed transaction the callback therefore never sees a result marked OK. A
    ''' Nothing array is ignored.
    ''' </summary>
    Private Sub ClearResults(ByVal results() As Win.Comm.Result)

        If results Is Nothing Then Exit Sub
        For i As Integer = 0 To results.Length - 1
            If results(i) IsNot Nothing AndAlso results(i).IsOK Then
                results(i) = Nothing
            End If
        Next

    End Sub

#End Region

#Region "ASComm interface - Write - Multithreaded"

    ''' <summary>
    ''' Validates the request, device, items and values and sets the request state on the
    ''' caller's thread, then hands the write to a new worker thread. Returns False without
    ''' starting a thread when validation fails.
    ''' </summary>
    Friend Function BeginWriteThreaded(ByVal request As IRequest, ByVal items() As Win.Comm.Item, ByVal valuesToWrite() As Object, ByVal callback As ReadOrWriteAsyncCompleteCallback) As Boolean

        Try

            Debug.Assert(callback IsNot Nothing, "[C6IOSCORE-0185] Callback should not be Nothing")

            'Make sure request is not Nothing
            If request Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0186", "Request cannot be Nothing.")
                Return False
            End If

            'Make sure the device is recognized
            Dim asCommDevice As Win.Comm.Device = Nothing
            If Not mASCommDeviceDictionary.TryGetValue(request.DeviceID, asCommDevice) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0187", String.Format("Device '{0}' is not recognized by ASCommManager; cannot begin write.", request.DeviceID))
                Return False
            End If

            'Make sure item was specified
            If items Is Nothing OrElse items.Length = 0 Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0188", String.Format("No items were specified; cannot begin write for device '{0}'.", request.DeviceID))
                Return False
            End If

            'Make sure values were specified
            If valuesToWrite Is Nothing OrElse valuesToWrite.Length = 0 Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0190", String.Format("No values were specified; cannot begin write for device '{0}'.", request.DeviceID))
                Return False
            End If

            'Make sure the number of items matches the number of values
            If items.Length <> valuesToWrite.Length Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0191", String.Format("Number of items ({1}) does not match number of values({2}); cannot begin write for device '{0}'.", request.DeviceID, items.Length, valuesToWrite.Length))
                Return False
            End If

            'Change the state of the request to signal the start of ASCommWrite operations
            If Not DirectCast(request, IRequestInternal).TrySetState(RequestState.InProcess_WaitingForIOResponse) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0192", String.Format("Cannot start write; cannot change request state from '{0}' to '{1}'.", request.State.ToString, RequestState.InProcess_WaitingForIOResponse.ToString), "Requestor=" & request.Requestor)
                Return False
            End If

            Dim args As New AsyncWriteArgsClass(request, asCommDevice, items, valuesToWrite, callback)   'pack the arguments for the write; they will be unpacked in the worker thread
            ' A new dedicated thread is started for each request. It is a foreground thread by
            ' default, so it keeps the process alive until the write and callback finish.
            Dim writeThread As New Thread(AddressOf WriteOnWorkerThread)
            writeThread.Start(args)

            ' True means only that the worker thread was started. The outcome of the write
            ' arrives through the callback.
            Return True

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0193", "ASCommManager.BeginWriteThreaded failed.", ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs on the worker thread. It moves the request to WaitingForIOResponse, performs the
    ''' blocking write, moves it to GettingIOResults, and then invokes the callback on this same
    ''' thread. If either state change is refused, no callback is made.
    ''' </summary>
    Private Sub WriteOnWorkerThread(ByVal args As Object)

        Try

            Debug.Assert(TypeOf args Is ASCommManager.AsyncWriteArgsClass, "[C6IOSCORE-0194]")
            Dim myargs As ASCommManager.AsyncWriteArgsClass = DirectCast(args, ASCommManager.AsyncWriteArgsClass)  'retrieve the asynchronous write parameters from the object
            ' One slot per item, so results(i) lines up with items(i) when passed to the
            ' callback.
            Dim results(myargs.Items.Length - 1) As Win.Comm.Result
            Dim ex As Exception = Nothing

            'Change the state of the request to signal the start of ASCommWrite operations
            If Not DirectCast(myargs.Request, IRequestInternal).TrySetState(RequestState.InProcess_WaitingForIOResponse) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0195", String.Format("Cannot start write; cannot change request state from '{0}' to '{1}'.", myargs.Request.State.ToString, RequestState.InProcess_WaitingForIOResponse.ToString), "Requestor=" & myargs.Request.Requestor)
                'Do not call the callback because no operation was carried out
                Exit Sub
            End If

            Try
                'Do the ASComm write (the actual ASComm transaction)
                myargs.Device.Write(myargs.Items, myargs.ValuesToWrite, results)
            Catch ex0 As Win.Comm.ChannelException
                ex = ex0
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0196", String.Format("Device.Write failed for device '{0}'. {1} {2} {3}", myargs.Request.DeviceID, ex0.Category.ToString, ex0.ErrorCode.ToString, ex0.Message))
            Catch ex0 As Win.Comm.DeviceException
                ex = ex0
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0197", String.Format("Device.Write failed for device '{0}'. {1} {2} {3}", myargs.Request.DeviceID, ex0.Category.ToString, ex0.ErrorCode.ToString, ex0.Message))
            Catch ex0 As Net.Sockets.SocketException
                ex = ex0
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0198", String.Format("Device.Write failed for device '{0}'. {1}", myargs.Request.DeviceID, ex0.Message), _
                             "ErrorCode=" & ex0.ErrorCode, _
                             "NativeErrorCode=0x" & ex0.NativeErrorCode.ToString("X"), _
                             "SocketErrorCode=0x" & ex0.SocketErrorCode.ToString("X"))
            Catch ex1 As Exception
                ex = ex1
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0199", String.Format("Device.Write failed for device '{0}'.", myargs.Request.DeviceID), ex1)
            End Try

            'Check state of request
            If Not DirectCast(myargs.Request, IRequestInternal).TrySetState(RequestState.InProcess_GettingIOResults) Then
                RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0200", String.Format("Cannot process read results; cannot change request state from '{0}' to '{1}'.", myargs.Request.State.ToString, RequestState.InProcess_GettingIOResults.ToString), "Requestor=" & myargs.Request.Requestor)
                'Do not call the callback because no operation was carried out
                Exit Sub
            End If

            'Do the async callback
            If myargs.Callback IsNot Nothing Then myargs.Callback(myargs.Request, myargs.Items, results, ex)

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0201", "ASCommManager.WriteOnWorkerThread failed.", ex)
        End Try

    End Sub

#End Region

#Region "IDisposable Support"

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call disposes the ASComm component, and later calls do nothing.
        If Not disposedValue Then
            If disposing Then
                If mASComm IsNot Nothing Then mASComm.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "AsyncArgs class"

    ''' <summary>
    ''' Comparable to .Net AsyncResult object, but for use by ASCommManager
    ''' </summary>
    ''' <remarks>Do not expose publicly</remarks>
    Private Class AsyncArgsClass
        ''' <summary>
        ''' All fields are read-only and set once in the constructor. Thread.Start and the
        ''' IAsyncResult state each carry a single Object, so everything the worker or
        ''' completion callback needs travels in this one instance.
        ''' </summary>
        Public ReadOnly Request As IRequest
        Public ReadOnly Device As Win.Comm.Device
        Public ReadOnly Items() As Win.Comm.Item
        Public ReadOnly Callback As ReadOrWriteAsyncCompleteCallback
        Public Sub New(ByVal request As IRequest, ByVal device As Win.Comm.Device, ByVal items() As Win.Comm.Item, ByVal callback As ReadOrWriteAsyncCompleteCallback)
            Me.Request = request
            Me.Device = device
            Me.Items = items
            Me.Callback = callback
        End Sub
    End Class

    ''' <summary>
    ''' Adds the values for a write. The write worker casts to this type, so BeginWriteThreaded
    ''' must pass it rather than the base class.
    ''' </summary>
    Private Class AsyncWriteArgsClass
        Inherits AsyncArgsClass
        Public ReadOnly ValuesToWrite() As Object
        Public Sub New(ByVal request As IRequest, ByVal device As Win.Comm.Device, ByVal items() As Win.Comm.Item, ByVal valuesToWrite() As Object, ByVal callback As ReadOrWriteAsyncCompleteCallback)
            MyBase.New(request, device, items, callback)
            Me.ValuesToWrite = valuesToWrite
        End Sub
    End Class

#End Region

End Class
