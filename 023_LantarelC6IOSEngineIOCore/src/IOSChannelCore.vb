Imports Lantarel.C6.IOS.DataObjects
Imports Lantarel.C6.Messages


''' <summary>
''' One configured channel. The constructor normalizes and validates the settings. Phases 1 and
''' 2 decide whether the channel is read directly, read as part of a multi-value register, or
''' takes its value from another channel.
''' </summary>
Public Class IOSChannelCore
    Implements IRequestItem

    ''' <summary>
    ''' Shared by all instances, so the limit on deprecation messages applies to the whole
    ''' process.
    ''' </summary>
    Private Shared mHdrAttributeErrorMsgCount As Integer
    Private Const cMaxHdrAttributeErrorMsgs As Integer = 100

    ' chChannels entries
    Private mChannelID As Integer 'Long
    Private mChannelName As String
    Private mDeviceID As Integer 'Long
    Private mHWAddress As String
    Private mHWQty As Integer
    Private mHWBitNumber As System.Nullable(Of Integer)

    Private mHWDataType As HardwareDataTypeID
    Private mDASDataType As HardwareDataTypeID

    Private mRefreshRate As Integer
    Private mHWReadAllowed As Boolean
    Private mHWWriteAllowed As Boolean
    ''' <summary>
    ''' Nothing when the channel has no attributes, never an empty array.
    ''' </summary>
    Private mAttributes() As String
    Private mHDRUsage As ChannelHDRUsageType  ' HDR attribute with string suffix
    Private mUnitId As Integer ' Unit ID
    Private mChannelGroupID As String = Nothing

    ' chScaling entries
    Private mScaling As IOSChannelScaling = Nothing


    ' chDeviceAddressXRef entries
    Private mDriverTag As Object = Nothing
    Private mParent As IOSMainCore
    Private mDevice As IOSDeviceCore

    ' chValues entries
    Private mSimulation As IOSChannelSimulation = Nothing

    Private mUpdateType As ChannelUpdateType

    Private WithEvents mPrimaryReadChannel As IOSChannelCore = Nothing

    Public Enum ChannelUpdateType As Integer
        Unknown = 0
        NoUpdates = 1
        ReadSingleValueFromDevice = 2
        ReadMultipleValuesFromDevice = 3
        UpdateSingleValueFromOtherChannel = 4
    End Enum

    ''' <summary>
    ''' When UpdateType is UpdateSingleValueFromOtherChannel, this is the index of the
    ''' array element from which this channel takes its current value. This will be zero
    ''' when the channel reads a non-array register.
    ''' </summary>
    ''' <remarks></remarks>
    Private mValueArrayIndex As Integer = 0

    ''' <summary>
    ''' When UpdateType is UpdateSingleValueFromOtherChannel, this is the index of the
    ''' UDT member from which this channel takes its current value. This will be -1 when the
    ''' channel reads anything other than a UDT register.
    ''' </summary>
    ''' <remarks></remarks>
    Private mValueMemberIndex As Integer = -1

    ''' <summary>
    ''' Writer object. Lazy-loaded the first time Write() is called.
    ''' </summary>
    ''' <remarks></remarks>
    Protected mWriter As IChannelWriter

    ''' <summary>
    ''' This flag ensures that OnRequestComplete() only runs once per cycle. It is set to false
    ''' when either (1) a request is canceled (in which case the channel is experiencing a
    ''' com fault) or (2) a new cycle begins, whichever happens first. It is set to true
    ''' when the first call to OnRequestComplete() runs.
    ''' </summary>
    ''' <remarks></remarks>
    Private mOnRequestCompleteHasBeenCalled As Boolean


    ' Items exposed to main program
    Public Event RequestComplete(ByVal sender As Object, ByVal e As ChannelRequestCompleteEventArgs)

    Private mTimestamp As DateTime
    Private mValue As IOSDataClass
    Private mValueForRequest As IOSDataClass

    ''' <summary>
    ''' Set/cleared by the RequestComplete handlers
    ''' </summary>
    ''' <remarks></remarks>
    Private mMostRecentReadSucceeded As System.Nullable(Of Boolean) = Nothing


    ''' <summary>
    ''' Missing settings get defaults: quantity 1, reads allowed, writes not allowed. Throws
    ''' SimpleMessageException for a channel ID of zero or less, an unknown device, or an
    ''' unrecognized data type.
    ''' </summary>
    Protected Friend Sub New(ByVal parent As IOSMainCore,
                             ByVal channelID As Integer, ' Long, 
                             ByVal channelName As String,
                             ByVal deviceID As Integer, ' Long, 
                             ByVal hwAddress As String,
                             ByVal hwQty As System.Nullable(Of Integer),
                             ByVal hwBitNumber As System.Nullable(Of Integer),
                             ByVal hwDataTypeText As String,
                             ByVal dasDataTypeText As String,
                             ByVal refreshRate As System.Nullable(Of Integer),
                             ByVal hwReadAllowed As System.Nullable(Of Boolean),
                             ByVal hwWriteAllowed As System.Nullable(Of Boolean),
                             ByVal attributes As String,
                             ByVal unitId As System.Nullable(Of Integer),
                             ByVal groupNumber As String,
                             ByVal scalingHWMin As System.Nullable(Of Decimal),
                             ByVal scalingHWMax As System.Nullable(Of Decimal),
                             ByVal scalingDASMin As System.Nullable(Of Decimal),
                             ByVal scalingDASMax As System.Nullable(Of Decimal))

        ' Main initialization routine
        mParent = parent
        mChannelID = channelID
        mChannelName = channelName
        mDeviceID = deviceID
        mDevice = Nothing
        mHWAddress = hwAddress
        ' A null, zero or negative quantity compares as not greater than 1, so it becomes 1.
        If hwQty > 1 Then
            mHWQty = hwQty.GetValueOrDefault()
        Else
            mHWQty = 1
        End If

        mHWBitNumber = hwBitNumber
        mHWDataType = HardwareDataTypeFunctions.GetHardwareDataTypeIDForName(hwDataTypeText)
        mDASDataType = HardwareDataTypeFunctions.GetHardwareDataTypeIDForName(dasDataTypeText)
        ' A missing rate becomes 0 here. The group ID at the format call is built from this
        ' value, before the 10000 default and before Validate clamps the rate. So a non-HDR
        ' channel with no rate gets "-0-" in its group ID while RefreshRate reports 10000.
        mRefreshRate = refreshRate.GetValueOrDefault()

        If hwReadAllowed.HasValue Then
            mHWReadAllowed = hwReadAllowed.GetValueOrDefault()
        Else
            mHWReadAllowed = True
        End If

        If hwWriteAllowed.HasValue Then
            mHWWriteAllowed = hwWriteAllowed.GetValueOrDefault()
        Else
            mHWWriteAllowed = False
        End If


        ' Convert the attributes to an array of strings
        If String.IsNullOrEmpty(attributes) Then
            mAttributes = Nothing
        Else
            ' Attribute names are upper-cased, stripped of hyphens and underscores, and split
            ' on semicolons with empty entries dropped. Example: "Cal-HDR;;watch_dog" gives
            ' {"CALHDR", "WATCHDOG"}.
            mAttributes = attributes.ToUpper.Replace("-", "").Replace("_", "").Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)

            ' Input such as ";;" leaves no entries. Nothing is stored instead of an empty
            ' array so callers need only one null test.
            If mAttributes.Length = 0 Then
                mAttributes = Nothing
            End If

            ' Fix spelling mistakes in certain attribute names
            If mAttributes IsNot Nothing Then
                For i = 0 To mAttributes.Length - 1
                    Select Case mAttributes(i)
                        Case "READSECONDSETDAHSCLOCK"
                            mAttributes(i) = "READSECONDSETDASCLOCK"
                    End Select
                Next
            End If
        End If


        ' Some attributes require special processing
        mHDRUsage = ChannelHDRUsageType.None

        If mAttributes IsNot Nothing Then

            ' The checks run in the order CALHDR, JULIANHDR, VMCHDR, so the first one present
            ' wins and any later one is reported and ignored.
            If mAttributes.Contains("CALHDR") Then
                If mHDRUsage = ChannelHDRUsageType.None Then
                    mHDRUsage = ChannelHDRUsageType.CalHDR
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6IOSCORE-0102", String.Format("Only one HDR attribute is allowed for a channel. Attribute '{0}' will be ignored. Channel {1} ""{2}"".", "CALHDR", mChannelID, mChannelName))
                End If
            End If


            If mAttributes.Contains("JULIANHDR") Then
                If mHDRUsage = ChannelHDRUsageType.None Then
                    mHDRUsage = ChannelHDRUsageType.JulianHDR
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6IOSCORE-0103", String.Format("Only one HDR attribute is allowed for a channel. Attribute '{0}' will be ignored. Channel {1} ""{2}"".", "JULIANHDR", mChannelID, mChannelName))
                End If
            End If


            If mAttributes.Contains("VMCHDR") Then
                If mHDRUsage = ChannelHDRUsageType.None Then
                    mHDRUsage = ChannelHDRUsageType.VMCHDR
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6IOSCORE-0104", String.Format("Only one HDR attribute is allowed for a channel. Attribute '{0}' will be ignored. Channel {1} ""{2}"".", "VMCHDR", mChannelID, mChannelName))
                End If
            End If


            ' Old HDR attribute is deprecated
            If mHdrAttributeErrorMsgCount < cMaxHdrAttributeErrorMsgs Then

                If mAttributes.Contains("HDR") AndAlso mHDRUsage = ChannelHDRUsageType.None Then
                    MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6IOSCORE-0105", String.Format("Attribute '{0}' has been superseded by {1}, {2}, and {3}. Use one of the new attributes instead. Channel {4} ""{5}"".", "HDR", "CALHDR", "JULIANHDR", "VMCHDR", mChannelID, mChannelName))
                    mHdrAttributeErrorMsgCount += 1

                    If mHdrAttributeErrorMsgCount = cMaxHdrAttributeErrorMsgs Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOSCORE-0220", "Will not generate any more C6IOSCORE-0105 messages.")
                    End If
                End If

            End If

        End If


        ' Determine the Unit ID
        If unitId.HasValue Then
            mUnitId = unitId.GetValueOrDefault()
        ElseIf channelID > 0 Then
            ' Without an explicit unit, the first digit of the channel ID is used. Example:
            ' 12345 gives unit 1 and 234567 gives unit 2. Units 10 to 99 therefore need an
            ' explicit value.
            mUnitId = CInt(channelID.ToString.Substring(0, 1))
        End If


        ' Determine the group number, if any
        Dim strGroup As String
        Dim strSuffix As String

        If Not String.IsNullOrEmpty(groupNumber) Then
            strGroup = groupNumber.ToUpper()
        Else
            ' Example: unit 1, channel 11234 gives channelNum 1234, within 1000 to 1999, so
            ' the group is "1VMC". Channel 12345 falls outside that range and is rounded down
            ' to the hundred, giving "12300".
            Dim channelNum As Integer = mChannelID Mod 10000

            If ((mUnitId >= 1 AndAlso mUnitId <= 9 AndAlso mChannelID >= 10000 AndAlso mChannelID <= 99999) _
                    OrElse (mUnitId >= 10 AndAlso mUnitId <= 99 AndAlso mChannelID >= 100000 AndAlso mChannelID <= 999999)) _
                    AndAlso (channelNum >= 1000 AndAlso channelNum <= 1999) Then
                strGroup = mUnitId & "VMC"
            Else
                strGroup = (mChannelID - mChannelID Mod 100).ToString()
            End If
        End If


        ' Determine suffix text
        strSuffix = Nothing

        Select Case HDRUsage
            Case ChannelHDRUsageType.CalHDR
                strSuffix = "-CALHDR"

            Case ChannelHDRUsageType.JulianHDR
                strSuffix = "-JULIANHDR"

            Case ChannelHDRUsageType.VMCHDR
                strSuffix = "-VMCHDR"
        End Select


        ' Channels with equal group IDs share a group. Example: device 3, group "12300", rate
        ' 10000, CALHDR gives "3-12300-10000-CALHDR". The suffix keeps each HDR kind apart
        ' from plain channels with the same device, group and rate.
        mChannelGroupID = String.Format("{0}-{1}-{2}{3}", mDeviceID, strGroup, mRefreshRate, strSuffix)


        ' Store the scaling information
        If scalingHWMin IsNot Nothing OrElse
                scalingHWMax IsNot Nothing OrElse
                scalingDASMin IsNot Nothing OrElse
                scalingDASMax IsNot Nothing Then

            ' Once any bound is given, every missing bound becomes 0. Example: only HWMax =
            ' 100 gives HW 0 to 100 and DAS 0 to 0. CanScale decides whether the bounds are
            ' used.
            mScaling = New IOSChannelScaling()

            mScaling.HWMin = scalingHWMin.GetValueOrDefault()

            mScaling.HWMax = scalingHWMax.GetValueOrDefault()

            mScaling.DASMin = scalingDASMin.GetValueOrDefault()
            mScaling.DASMax = scalingDASMax.GetValueOrDefault()
        End If


        ' Default refresh rate for channels without an HDR attribute
        If Not refreshRate.HasValue AndAlso HDRUsage = ChannelHDRUsageType.None Then
            mRefreshRate = cDefaultChannelRefreshFrequency
        End If


        ' Validate may throw SimpleMessageException, leaving the channel unconstructed. It can
        ' also drop the bit number and clamp the rate, so it must run before ClearData sizes
        ' the value objects.
        Me.Validate(hwDataTypeText, dasDataTypeText)
        Me.ClearData()
    End Sub


    Private Sub Validate(ByVal hwDataTypeText As String, ByVal dasDataTypeText As String)
        ' Check for validity of the channel 

        If mChannelID <= 0 Then
            Throw New SimpleMessageException(String.Format("Channel ID '{0}' is not allowed. Cannot load channel ""{1}""", mChannelID, mChannelName))
        End If


        mDevice = Nothing

        ' This sets mDevice, which later code dereferences without a null check. The device
        ' must already be loaded in the parent before its channels are created.
        If Not mParent.DevicesManager.Devices.TryGetValue(mDeviceID, mDevice) Then
            Throw New SimpleMessageException(String.Format("Device {0} does not exist. Cannot load channel {1} ""{2}"".", mDeviceID, mChannelID, mChannelName))
        End If


        ' mHWBitNumber
        If mHWBitNumber.HasValue Then
            If (mDASDataType = HardwareDataTypeID.SINT AndAlso (mHWBitNumber < 0 OrElse mHWBitNumber > 7)) OrElse
                    (mDASDataType = HardwareDataTypeID.INT AndAlso (mHWBitNumber < 0 OrElse mHWBitNumber > 15)) OrElse
                    (mDASDataType = HardwareDataTypeID.DINT AndAlso (mHWBitNumber < 0 OrElse mHWBitNumber > 31)) Then

                Throw New SimpleMessageException(String.Format("Bit {0} is not allowed for data type '{1}'. Cannot load channel {2} ""{3}"".", mHWBitNumber.ToString(), hwDataTypeText, mChannelID, mChannelName))


            ElseIf mDASDataType <> HardwareDataTypeID.SINT AndAlso mDASDataType <> HardwareDataTypeID.INT AndAlso mDASDataType <> HardwareDataTypeID.DINT Then
                MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6IOSCORE-0106", String.Format("Bit '{0}' is not allowed for data type '{1}'; bit will be ignored. Channel {2} ""{3}"".", mHWBitNumber, hwDataTypeText, mChannelID, mChannelName))
                mHWBitNumber = Nothing
            End If
        End If


        ' mHWDataType
        If mHWDataType = HardwareDataTypeID.None Then
            Throw New SimpleMessageException(String.Format("HWDataType '{0}' is not recognized. Cannot load channel {1} ""{2}"".", hwDataTypeText, mChannelID, mChannelName))
        End If

        ' mDASDataType
        If mDASDataType = HardwareDataTypeID.None Then
            Throw New SimpleMessageException(String.Format("DASDataType '{0}' is not recognized. Cannot load channel {1} ""{2}"".", dasDataTypeText, mChannelID, mChannelName))
        End If


        ' mRefreshRate
        If mRefreshRate < 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6IOSCORE-0107", String.Format("Refresh rate must be >= zero; {0} is not allowed. Channel {1} ""{2}"".", mRefreshRate, mChannelID, mChannelName))
            mRefreshRate = 0
        ElseIf mRefreshRate > 0 AndAlso mRefreshRate < 1000 Then
            MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6IOSCORE-0108", String.Format("Refresh rate changed from {0} to {1} milliseconds. Channel {2} ""{3}"".", mRefreshRate, 1000, mChannelID, mChannelName))
            mRefreshRate = 1000
        ElseIf mRefreshRate > 60000 Then
            MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6IOSCORE-0109", String.Format("Refresh rate changed from {0} to {1} milliseconds. Channel {2} ""{3}"".", mRefreshRate, 60000, mChannelID, mChannelName))
            mRefreshRate = 60000
        End If


        ' A JulianHDR or VMCHDR channel must involve %W addressing when used with
        ' a GE PLC
        If (mHDRUsage = ChannelHDRUsageType.JulianHDR OrElse mHDRUsage = ChannelHDRUsageType.VMCHDR) AndAlso
                mDevice IsNot Nothing AndAlso mDevice.PLCType = "GEPAC" Then

            ' %W and %R addresses are both accepted. Any other address only raises a message,
            ' and the channel still loads.
            If Not mHWAddress.StartsWith("%W") AndAlso Not mHWAddress.StartsWith("%R") Then
                MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6IOSCORE-0110", String.Format("For HDR data, HWAddress must be a %W register for a GE PLC. Channel {0} ""{1}"", address ""{2}"".", mChannelID, mChannelName, mHWAddress))
            End If
        End If
    End Sub


    Public Sub ClearData()
        mTimestamp = Nothing
        ' Each value object is created only once and is cleared on later calls. After
        ' OnRequestComplete swaps buffers, these fields refer to different objects than
        ' before.
        If mValue Is Nothing Then mValue = New IOSDataClass(Me.GetDescriptionForIOSDataClass(), mHWDataType, mHWQty)
        mValue.ClearData()

        If mValueForRequest Is Nothing Then mValueForRequest = New IOSDataClass(Me.GetDescriptionForIOSDataClass(), mHWDataType, mHWQty)
        mValueForRequest.ClearData()

        mMostRecentReadSucceeded = Nothing
    End Sub


    Dim mDescriptionForIOSDataClass As String
    Private Function GetDescriptionForIOSDataClass() As String
        ' Built lazily and cached. The channel ID and address do not change after
        ' construction, so the text stays correct.
        If mDescriptionForIOSDataClass Is Nothing Then
            mDescriptionForIOSDataClass = String.Format("Channel {0}: {1}", mChannelID, mHWAddress)
        End If
        Return mDescriptionForIOSDataClass
    End Function


#Region "Exposed members"

    Public ReadOnly Property Parent() As IOSMainCore
        <DebuggerStepThrough()>
        Get
            Return mParent
        End Get
    End Property


    ' chChannels entries
    Public ReadOnly Property ChannelID() As Integer
        <DebuggerStepThrough()>
        Get
            Return mChannelID
        End Get
    End Property

    Private ReadOnly Property ChannelIDNullableInteger() As System.Nullable(Of Integer) Implements IRequestItem.ChannelID
        Get
            Return mChannelID
        End Get
    End Property


    Public ReadOnly Property ChannelName() As String
        <DebuggerStepThrough()>
        Get
            Return mChannelName
        End Get
    End Property

    Public ReadOnly Property DeviceID() As Integer
        <DebuggerStepThrough()>
        Get
            Return mDeviceID
        End Get
    End Property

    Public ReadOnly Property Device() As IOSDeviceCore
        <DebuggerStepThrough()>
        Get
            Return mDevice
        End Get
    End Property


    Public ReadOnly Property HWAddress() As String Implements IRequestItem.HWAddress
        <DebuggerStepThrough()>
        Get
            Return mHWAddress
        End Get
    End Property

    Public ReadOnly Property HWQty() As Integer Implements IRequestItem.HWQty
        <DebuggerStepThrough()>
        Get
            Return mHWQty
        End Get
    End Property

    Public ReadOnly Property HWBitNumber() As System.Nullable(Of Integer)
        <DebuggerStepThrough()>
        Get
            Return mHWBitNumber
        End Get
    End Property

    Public ReadOnly Property HWDataType() As HardwareDataTypeID Implements IRequestItem.HWDataType
        <DebuggerStepThrough()>
        Get
            Return mHWDataType
        End Get
    End Property

    Public ReadOnly Property DASDataType() As HardwareDataTypeID Implements IRequestItem.DASDataType
        <DebuggerStepThrough()>
        Get
            Return mDASDataType
        End Get
    End Property


    Public ReadOnly Property RefreshRate() As Integer
        <DebuggerStepThrough()>
        Get
            Return mRefreshRate
        End Get
    End Property

    Public ReadOnly Property HWReadAllowed() As Boolean
        <DebuggerStepThrough()>
        Get
            Return mHWReadAllowed
        End Get
    End Property

    Public ReadOnly Property HWWriteAllowed() As Boolean
        <DebuggerStepThrough()>
        Get
            Return mHWWriteAllowed
        End Get
    End Property

    Public ReadOnly Property Attributes() As String()
        <DebuggerStepThrough()>
        Get
            Return mAttributes
        End Get
    End Property


    <DebuggerStepThrough()>
    Public Function AttributesText() As String
        If mAttributes Is Nothing Then
            Return Nothing
        End If

        Return String.Join(";", mAttributes)
    End Function


    Public Function HasAttribute(ByVal attributeName As String) As Boolean
        Return mAttributes IsNot Nothing AndAlso
                attributeName IsNot Nothing AndAlso
                mAttributes.Contains(attributeName.ToUpperInvariant())
    End Function


    Public ReadOnly Property HasWatchdogAttribute() As Boolean
        <DebuggerStepThrough()>
        Get
            Return HasAttribute("WATCHDOG")
        End Get
    End Property


    Public ReadOnly Property HasVMCAttribute() As Boolean
        <DebuggerStepThrough()>
        Get
            Return HasAttribute("VMC")
        End Get
    End Property


    Public ReadOnly Property HasHDRAttribute() As Boolean
        <DebuggerStepThrough()>
        Get
            Return mHDRUsage <> ChannelHDRUsageType.None
        End Get
    End Property


    ''' <summary>
    ''' Specifies which HDR type is used by the channel. No mixing of types is allowed.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property HDRUsage() As ChannelHDRUsageType
        <DebuggerStepThrough()>
        Get
            Return mHDRUsage
        End Get
    End Property


    Public ReadOnly Property UnitId() As Integer
        <DebuggerStepThrough()>
        Get
            Return mUnitId
        End Get
    End Property


    Public ReadOnly Property ChannelGroupID As String
        <DebuggerStepThrough()>
        Get
            Return mChannelGroupID
        End Get
    End Property


    Public ReadOnly Property Simulation() As IOSChannelSimulation
        <DebuggerStepThrough()>
        Get
            Return mSimulation
        End Get
    End Property


    Friend Sub SetSimulation(ByVal s As IOSChannelSimulation)
        mSimulation = s
    End Sub


    Public ReadOnly Property Scaling() As IOSChannelScaling
        <DebuggerStepThrough()>
        Get
            Return mScaling
        End Get
    End Property


    Public ReadOnly Property Timestamp() As DateTime
        <DebuggerStepThrough()>
        Get
            Return mTimestamp
        End Get
    End Property


    Public ReadOnly Property Value() As IOSDataClass
        <DebuggerStepThrough()>
        Get
            Return mValue
        End Get
    End Property


    ''' <summary>
    ''' Returns the most recently obtained numeric value for this channel, if the
    ''' channel can hold a numeric value and if a valid value has been obtained. 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>A system.nullable value is returned because other methods have the
    ''' ability to return values that are not allowed to be returned by a value of
    ''' type System.Double (for example).
    ''' </remarks>
    Public Function GetNumericValue() As System.Nullable(Of Decimal)
        Dim val As IOSDataClass = Me.Value()
        If val Is Nothing Then
            Return Nothing
        End If

        ' Element 0 with member -1 means the first element with no UDT member selected.
        Return val.GetNumericValue(0, -1)
    End Function


    ''' <summary>
    ''' Returns the most recently obtained Boolean value for this channel, if the
    ''' channel can hold a Boolean value or a value that can be interpreted as True
    ''' or False, and if a valid value has been obtained. 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>A system.nullable value is returned because other methods have the
    ''' ability to return values that are not allowed to be returned by a value of
    ''' type System.Double (for example).
    ''' </remarks>
    Public Function GetBooleanValue() As System.Nullable(Of Boolean)
        Dim val As IOSDataClass = Me.Value()
        If val Is Nothing Then
            Return Nothing
        End If

        Return val.GetBooleanValue(0, -1)
    End Function


    ''' <summary>
    ''' Returns the most recently obtained value for this channel in string format.
    ''' If the channel is an array, the value of the last element in the array is
    ''' returned. For example, if a channel is an integer array of length 2
    ''' ("10011[2]") and it has a value {123, 234}, this method returns the
    ''' value "234".
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Some methods here cannot convert a value into a System.String, so the
    ''' return value might be null.
    ''' </remarks>
    Public Function GetStringValue() As String
        Dim val As IOSDataClass = Me.Value()
        If val Is Nothing Then
            Return Nothing
        End If

        Return val.ToStringUsingEnUsCulture()
    End Function


    ''' <summary>
    ''' Indicates whether the most recent read succeeded. A null indicates that it
    ''' cannot be determined.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MostRecentReadSucceeded() As System.Nullable(Of Boolean)
        Get
            Return mMostRecentReadSucceeded
        End Get
    End Property

    ReadOnly Property IRequestItem_Value() As IOSDataClass Implements IRequestItem.Value
        <DebuggerStepThrough()>
        Get
            Return mValueForRequest
        End Get
    End Property


    ReadOnly Property IRequestItem_OnRequestCompleteHasBeenCalled() As Boolean Implements IRequestItem.OnRequestCompleteHasBeenCalled
        <DebuggerStepThrough()>
        Get
            Return mOnRequestCompleteHasBeenCalled
        End Get
    End Property

    <DebuggerStepThrough()>
    Sub IRequestItem_ResetOnRequestCompleteCalledFlag() Implements IRequestItem.ResetOnRequestCompleteCalledFlag
        mOnRequestCompleteHasBeenCalled = False
    End Sub

    Sub IRequestItem_OnRequestComplete(tstamp As Date, succeeded As Boolean) Implements IRequestItem.OnRequestComplete
        ' Runs once per cycle. Later calls return until ResetOnRequestCompleteCalledFlag
        ' clears the flag, so a second completion in the same cycle neither swaps buffers nor
        ' raises the event again.
        If mOnRequestCompleteHasBeenCalled Then Return


        mOnRequestCompleteHasBeenCalled = True


        ' On failure the previous value and timestamp are kept and only the success flag
        ' changes. UpdateValueFromOtherChannel clears its value on failure instead.
        If succeeded Then
            mTimestamp = tstamp
            ' The filled request buffer becomes the published value and a new buffer is
            ' allocated, so the next read fills a fresh object instead of overwriting the
            ' value just published.
            mValue = mValueForRequest

            mValueForRequest = New IOSDataClass(Me.GetDescriptionForIOSDataClass(), mHWDataType, mHWQty)


            ' Perform scaling if the channel is set to do this
            If mScaling IsNot Nothing AndAlso mScaling.CanScale Then
                Try
                    mValue.Value = mScaling.GetScaledDASValue(CDec(mValue.Value))
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0267", String.Format("Cannot scale value '{0}' for channel {1} '{2}'.", mValue.Value.ToString, mChannelID, mChannelName), ex.Message)
                End Try
            End If
        End If


        ' Update flag and raise the RequestComplete event
        mMostRecentReadSucceeded = succeeded

        ' The event is raised for both success and failure. Channels that share this channel's
        ' value react to it.
        RaiseEvent RequestComplete(Me, New ChannelRequestCompleteEventArgs(tstamp, succeeded))
    End Sub


    ''' <summary>
    ''' Fires after the primary channel has published its new value, so the element copied here
    ''' belongs to the same cycle.
    ''' </summary>
    Private Sub mPrimaryReadChannel_RequestComplete(ByVal sender As Object, ByVal e As ChannelRequestCompleteEventArgs) Handles mPrimaryReadChannel.RequestComplete
        UpdateValueFromOtherChannel(e.TStamp, e.Succeeded)

        ' Pass the event on to outside consumers
        RaiseEvent RequestComplete(Me, e)
    End Sub


    Friend Sub UpdateValueFromOtherChannel(ByVal tstamp As Date, ByVal succeeded As Boolean)
        ' The assertion only fires in debug builds. Release builds return silently when the
        ' update type does not match.
        System.Diagnostics.Debug.Assert(mUpdateType = ChannelUpdateType.UpdateSingleValueFromOtherChannel, "[C6IOSCORE-0111]")
        If mUpdateType <> ChannelUpdateType.UpdateSingleValueFromOtherChannel Then
            Exit Sub
        End If

        System.Diagnostics.Debug.Assert(mPrimaryReadChannel IsNot Nothing, "[C6IOSCORE-0112]")
        If mPrimaryReadChannel Is Nothing Then
            Exit Sub
        End If

        System.Diagnostics.Debug.Assert(mHWQty = 1)


        ' The channel never stores a reference to an array value, so
        ' mValueForRequest is not used.

        If mDevice IsNot Nothing AndAlso mDevice.SimulateValues AndAlso mSimulation IsNot Nothing AndAlso mSimulation.SimulationIsActive Then
            ' If the channel's read is redirected by a C6EDG-171 share register channel and the
            ' channel's value is being simulated, always let the value simulator update the value.
            ' Do not store or scale the value obtained for the share register channel
            If mValue IsNot Nothing Then
                mTimestamp = tstamp
                ' While simulating, the primary channel's value and success flag are ignored.
                ' The simulator is seeded with this channel's current numeric value, or 0 if
                ' there is none, and the read is always reported as succeeded.
                mValue.Value = mSimulation.GetUpdatedValue(mValue.GetNumericValue(0, -1).GetValueOrDefault())
                mMostRecentReadSucceeded = True

            Else
                mTimestamp = tstamp
                mValue.ClearData()
                mMostRecentReadSucceeded = False
            End If

        Else
            If succeeded Then
                Me.mTimestamp = tstamp

                ' Under normal circumstances the value is known to have expected member names
                mValue = New IOSDataClass(Me.GetDescriptionForIOSDataClass(), mHWDataType, mHWQty)
                mValue.Value = mPrimaryReadChannel.Value.Value(mValueArrayIndex, mValueMemberIndex)

                ' Perform scaling if the channel is set to do this AND if the increment value is 1.
                ' The increment value will be 1 only if hwQty is 1 (it must be!) and either the 
                ' HW and DAS values are both numeric or are both Boolean.
                If mScaling IsNot Nothing AndAlso mScaling.CanScale Then
                    Try
                        mValue.Value = mScaling.GetScaledDASValue(CDec(mValue.Value))
                    Catch ex As Exception
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6IOSCORE-0268", String.Format("Cannot scale value '{0}' for channel {1} '{2}'.", mValue.Value.ToString, mChannelID, mChannelName), ex.Message)
                    End Try
                End If

                mMostRecentReadSucceeded = True

            Else
                ' The channel's operation failed. Clear any old data so as not to imply
                ' that old data apply to this cycle

                ' The member names will be the same as the member names that
                ' already exist in mValue.
                mTimestamp = tstamp
                ' Unlike a direct read, a failed shared read clears the old value so it is not
                ' taken for this cycle's data.
                mValue.ClearData()
                mMostRecentReadSucceeded = False

            End If
        End If
    End Sub

#Region "Stuff related to update strategy"
    ' Stuff related to update strategy 
    Public ReadOnly Property UpdateType() As ChannelUpdateType
        <DebuggerStepThrough()>
        Get
            Return mUpdateType
        End Get
    End Property


    ''' <summary>
    ''' Determines which channels read multiple values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub DetermineUpdateTypePhase1()
        ' Single-element readable channels are left Unknown here for phase 2 to resolve.
        mUpdateType = ChannelUpdateType.Unknown

        ' Some of the checks are needed because the channel load-check
        ' logic is not yet complete. It currently detects that values are
        ' not available for the channel, but it does not determine that the
        ' hwReadAllowed (for example) is false. Eventually the channel
        ' load-check logic should do this and should reject the channel
        ' if key properties cannot be identified

        If Not mHWReadAllowed Then
            ' No reads for this channel are allowed
            mUpdateType = ChannelUpdateType.NoUpdates

        ElseIf mValue Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Informational, "C6IOSCORE-0113", String.Format("Cannot update channel {0} ""{1}""", mChannelID, mChannelName))
            mUpdateType = ChannelUpdateType.NoUpdates

        ElseIf mValue.ArrayLength > 1 OrElse mValue.IsUDT = True Then
            ' When reading arrays (values that have multiple dimensions) or
            ' UDTs (values that have multiple named members), then an
            ' explicit read of the register is used
            mUpdateType = ChannelUpdateType.ReadMultipleValuesFromDevice
        End If
    End Sub


    ''' <summary>
    ''' Determines whether each remaining single-element channel can take its value from a
    ''' channel that reads multiple values; otherwise the channel must be read.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub DetermineUpdateTypePhase2(channelsThatReadMultipleValues As ICollection(Of IOSChannelCore))
        ' Only channels left Unknown by phase 1 are examined. Phase 1 must therefore have run
        ' for every channel before phase 2 runs for any, or readers of multiple values would
        ' not yet be marked.
        If mUpdateType <> ChannelUpdateType.Unknown Then
            Return

        End If


        Dim arrayElement As Integer = 0
        Dim memberIndex As Integer = -1

        For Each channel In channelsThatReadMultipleValues
            ' Only channels on the same device whose refresh rate is at least as fast as this
            ' one qualify, and never this channel itself. For an Integer, Nothing is 0, so a
            ' channel with rate 0 accepts a reader of any rate. The first match in collection
            ' order wins.
            If channel.DeviceID = mDeviceID AndAlso
                channel.UpdateType = ChannelUpdateType.ReadMultipleValuesFromDevice AndAlso
                    (mRefreshRate = Nothing OrElse channel.RefreshRate <= mRefreshRate) AndAlso
                    channel.ChannelID <> mChannelID Then

                ' Determine the array element and UDT member of the other channel's
                ' value in which this channel's value will end up.
                If AddressMethodsAIMN.GetAIMN(mDevice.PLCType, mHWAddress, channel.HWAddress, channel.HWQty, channel.HWDataType, arrayElement, memberIndex) Then
                    mUpdateType = ChannelUpdateType.UpdateSingleValueFromOtherChannel
                    ' Because the field is declared WithEvents, this assignment subscribes the
                    ' handler for the primary channel's RequestComplete event.
                    mPrimaryReadChannel = channel
                    mValueArrayIndex = arrayElement
                    mValueMemberIndex = memberIndex

                    ' Assign this channel to the same group as the primary read channel
                    mChannelGroupID = channel.ChannelGroupID
                    Return
                End If
            End If
        Next


        ' If we get this far then the channel must be read
        mUpdateType = ChannelUpdateType.ReadSingleValueFromDevice
    End Sub
#End Region


#Region "System-level accessor properties"
    ' System-level accessor properties 

    ''' <summary>
    ''' This property is only used by the communication vendor, which
    ''' uses the value to store a reference to the ADR item or GENREAD/PUT
    ''' group associated with the item. C6 Core should never attempt to
    ''' set anything for this property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property CommVendorTag() As Object Implements IRequestItem.CommVendorTag
        <DebuggerStepThrough()>
        Get
            Return mDriverTag
        End Get
        Set(ByVal value As Object)
            mDriverTag = value
        End Set
    End Property
#End Region

#End Region


    ''' <summary>
    ''' Writes current values tied to a given channel to the CurrentIO.xml file.
    ''' </summary>
    ''' <param name="xmlwriter"></param>
    ''' <remarks></remarks>
    Friend Sub WriteXmlForUpdatingCurrentIORecord(xmlwriter As System.Xml.XmlTextWriter)
        ' A fixed en-US culture keeps "." as the decimal separator whatever the machine
        ' culture is.
        Dim cultureInfo As System.Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo("en-US")

        ' Setup the basic settings for this channel
        Dim strTag As String = "C" & mChannelID.ToString
        If mUpdateType = ChannelUpdateType.ReadMultipleValuesFromDevice Then
            strTag = "MultiValueC" & mChannelID.ToString
        End If

        Dim tstamp As DateTime = Me.Timestamp

        Dim sValue As String = Nothing
        ' This placeholder is written when no value could be formatted.
        Dim sXMLFormattedValue As String = "<IOS version=""6""/>"


        If Not Me.Value.HasMultipleElements Then
            Dim numericValue As Decimal? = Me.Value.GetNumericValue(0, -1)

            If numericValue.HasValue Then
                sValue = String.Format(cultureInfo, "{0}", numericValue)


                ' Because the value is numeric, the XML output requires
                ' escape sequences that are not legal for numeric values. Therefore,
                ' legal outputs have to be done in a manner that does not use escape
                ' sequences, and an inappropriate value like 1E+20 (and larger) will
                ' use an escape sequence and must be provided only in an output field
                ' named "<Value>"
                If Math.Abs(numericValue.Value) > 1.0E+12 Then
                    ' Value out of range for legal numeric output; move it to the Value field
                    sXMLFormattedValue = String.Format("<Value>{0}</Value>", ZZXmlMethods.EscapeIllegalCharacters(sValue))
                    sValue = Nothing
                End If

            Else
                ' Get a string that converts the raw data (if any) into a string
                Dim stringValue As String = Nothing

                ' Formatting errors are ignored, and the placeholder is then kept.
                Try
                    ' Access the raw value, if any. The current value in
                    ' case the channel is scaled might be a numeric value
                    ' while the "raw" value might be a string value
                    stringValue = Me.Value.Value.ToString
                Catch ex As Exception
                End Try


                If Not String.IsNullOrEmpty(stringValue) Then
                    sXMLFormattedValue = String.Format("<Value>{0}</Value>", ZZXmlMethods.EscapeIllegalCharacters(stringValue))
                End If
            End If

        ElseIf Not Me.Value.IsUDT Then
            ' Multiple-element channel that is not a UDT channel
            Dim elementsOnLine As Int32 = 0

            Dim oStringBuilder As New System.Text.StringBuilder
            oStringBuilder.AppendLine(String.Format("<CSV ioid=""{0}"" separator="";"">", mChannelID.ToString))

            For ctr As Integer = 0 To Me.Value.ArrayLength - 1
                ' 12 elements per line. This was selected as line length convenient for wrapping when areas
                ' that show the xml file exist
                If elementsOnLine = 12 Then
                    oStringBuilder.AppendLine()
                    elementsOnLine = 0
                End If

                elementsOnLine += 1

                Dim strArrayElement As String = Nothing

                Try
                    strArrayElement = String.Format(cultureInfo, "{0}", Me.Value.Value(ctr))
                Catch ex As Exception
                End Try

                ' An element that fails to format leaves an empty field, so later elements
                ' keep their positions.
                If Not String.IsNullOrEmpty(strArrayElement) Then
                    oStringBuilder.Append(ZZXmlMethods.EscapeIllegalCharacters(strArrayElement))
                End If

                If ctr < Me.Value.ArrayLength - 1 Then
                    oStringBuilder.Append(";"c)
                End If
            Next

            oStringBuilder.AppendLine()
            oStringBuilder.Append("</CSV>")

            sXMLFormattedValue = oStringBuilder.ToString
        Else
            ' Handle multi-element UDTs
            If Me.Value.UDTMemberCount > 0 Then
                Dim oStringBuilder As New System.Text.StringBuilder
                Dim oUDT As DataObjects.IUDT = Nothing

                ' Each array element becomes one <Value i="..."> element holding one <Item>
                ' per UDT member.
                For i = 0 To Me.Value.ArrayLength - 1
                    Try
                        oUDT = DirectCast(Me.Value.Value(i), DataObjects.IUDT)
                    Catch ex As Exception
                    End Try

                    oStringBuilder.AppendFormat("<Value i=""{0}"" datatype=""{1}"">", i, ZZXmlMethods.EscapeIllegalCharacters(Me.Value.HWDataTypeName))

                    For m = 0 To Me.Value.UDTMemberCount - 1
                        Dim memberName As String = Nothing

                        If oUDT IsNot Nothing Then
                            Try
                                memberName = oUDT.GetMemberNameForIndex(m)
                            Catch ex As Exception
                            End Try
                        End If

                        Dim memberValue As String = Nothing

                        Try
                            ' These are two separate try/catch statements so that a failure
                            ' to access the member value does not prevent the member name
                            ' from being obtained.
                            memberName = CType(Me.Value.Value(i), DataObjects.IUDT).GetMemberNameForIndex(m)
                            memberValue = String.Format(cultureInfo, "{0}", Me.Value.Value(i, m))
                        Catch ex As Exception
                        End Try

                        If Not String.IsNullOrEmpty(memberValue) Then
                            oStringBuilder.AppendFormat("<Item name=""{0}"">{1}</Item>", memberName, ZZXmlMethods.EscapeIllegalCharacters(memberValue))
                        Else
                            oStringBuilder.AppendFormat("<Item name=""{0}"" />", memberName)
                        End If
                    Next

                    oStringBuilder.Append("</Value>")
                Next

                sXMLFormattedValue = oStringBuilder.ToString()
            End If
        End If


        ' Device communication status doesn't change within a device's update cycle - it's either all good or all bad.
        If mDevice.WatchdogStatusIsCommFault Then
            sXMLFormattedValue = String.Format("{0}<LastGoodNValue>{1}</LastGoodNValue>", "<IOS version=""6""/>", sValue)
            sValue = Nothing
        End If


        CurrentIOXmlMethods.WriteOneItem(xmlwriter, strTag, tstamp, sValue, sXMLFormattedValue)
    End Sub


    Public Overridable Function Write(requestor As String, value As String, clearChannelData As Boolean) As Boolean
        Try
            ' Added 2016-05-03, updated 2016-05-31 to provide visibility of expected error conditions
            If Not Me.HWWriteAllowed Then
                ' Allow writes to sim PLC address even when write not allowed
                If Me.Device Is Nothing OrElse Not Me.Device.SimulateValues Then
                    MessageRaising.RaiseMessage(C6.Messages.SeverityLevel.Error, "C6IOSCORE-0266", String.Format("Cannot write '{1}' to channel '{0}'. Channel does not allow writes.", Me.ChannelID, value))
                    Return False
                End If
            End If


            ' The writer is chosen once from the hardware data type, which never changes after
            ' construction. Logix strings get their own writer, other string types are
            ' refused, and everything else uses the typical writer.
            If mWriter Is Nothing Then
                ' Create a writer that suits the channel's hardware data type
                If HardwareDataTypeFunctions.IsHardwareDataTypeALogixString(mHWDataType) Then
                    mWriter = New ChannelWriterLogixString(Me)

                Else
                    If HardwareDataTypeFunctions.IsHardwareDataTypeAnyString(mHWDataType) Then
                        MessageRaising.RaiseMessage(C6.Messages.SeverityLevel.Error, "C6IOSCORE-0203", String.Format("Cannot write '{1}' to channel '{0}'. No writer is available for data type '{2}'.", Me.ChannelID, value, mHWDataType.ToString))
                        Return False
                    End If

                    mWriter = New ChannelWriterTypical(Me)
                End If
            End If


            ' Handle the case in which the writer could not be instantiated
            If mWriter Is Nothing Then
                MessageRaising.RaiseMessage(C6.Messages.SeverityLevel.Error, "C6IOSCORE-0204", String.Format("Cannot write '{1}' to channel '{0}'. Channel does not have a writer instance.", Me.ChannelID, value))
                Return False
            End If


            ' Clear current data, if so desired
            If clearChannelData Then
                Me.ClearData()
            End If

            Return mWriter.Write(requestor, value)

        Catch ex As Exception
            MessageRaising.RaiseMessage(C6.Messages.SeverityLevel.Error, "C6IOSCORE-0205", String.Format("Cannot write '{1}' to channel '{0}'. Exception occurred while initializing IOSRequestItem instance.", Me.ChannelID, value), ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Immutable outside the assembly. A shared channel passes the primary channel's instance
    ''' on unchanged.
    ''' </summary>
    Public Class ChannelRequestCompleteEventArgs
        Private mTStamp As DateTime
        Private mSucceeded As Boolean

        Friend Sub New(ByVal tstamp As DateTime, ByVal succeeded As Boolean)
            mTStamp = tstamp
            mSucceeded = succeeded
        End Sub

        Public ReadOnly Property TStamp() As DateTime
            Get
                Return mTStamp
            End Get
        End Property

        Public ReadOnly Property Succeeded() As Boolean
            Get
                Return mSucceeded
            End Get
        End Property
    End Class

End Class
