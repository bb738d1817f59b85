' Base for a device manager that belongs to an IOSMainCore parent and holds one device dictionary
' labelled "AllDevices", which derived classes fill through LoadDefinitions. SetupWatchdogs
' collects the parent's watchdog-flagged channels once and hands that same list to every device,
' while SetupClocks has each device's clock set itself up. FindDevice looks devices up by driver
' and queue target path. Clock setting starts disallowed and changes only through
' SetIsClockSetAllowed, which logs each change.
Imports Lantarel.C6.Messages

Public MustInherit Class IOSDevicesManagerBase

    Private mParent As IOSMainCore
    Private mDevices As IOSDeviceDictionary
    Private mIsClockSetAllowed As Boolean


    '*****************************************************************************************
    '**** Load device information database
    '*****************************************************************************************
    Protected Friend MustOverride Sub LoadDefinitions()

    <DebuggerStepThrough()> _
    Protected Friend Sub New(ByVal parent As IOSMainCore)
        mParent = parent
        mDevices = New IOSDeviceDictionary("AllDevices")
        ' Stays false until a derived class calls SetIsClockSetAllowed.
        mIsClockSetAllowed = False
    End Sub

    Public ReadOnly Property Devices() As IOSDeviceDictionary
        <DebuggerStepThrough()> Get
            Return mDevices
        End Get
    End Property

    Protected Friend ReadOnly Property Parent() As IOSMainCore
        Get
            Return mParent
        End Get
    End Property

    'return nothing if find not successful.
    Public Function FindDevice(ByVal driverName As String, ByVal targetPath As String) As IOSDeviceCore
        ' Linear scan in ascending key order; the first device matching both strings wins, and
        ' comparison ignores case, so "Modbus" matches "MODBUS". An empty dictionary or no match
        ' falls through to Nothing.
        For Each dvc As IOSDeviceCore In mDevices.Values
            If String.Compare(dvc.DriverName, driverName, True) = 0 AndAlso _
               String.Compare(dvc.QueueTargetPath, targetPath, True) = 0 Then
                Return dvc
            End If
        Next
        Return Nothing
    End Function

    '*****************************************************************************************
    '*****Setup watchdog bits
    '*****************************************************************************************
    Friend Sub SetupWatchdogs()
        'Create a list of channels that contain the watchdog attribute.
        Dim watchdogChannels As New List(Of IOSChannelCore)
        ' The list is built before the device loop so every device receives the same list; it is
        ' empty when no channel carries the attribute.
        For Each chnl As IOSChannelCore In mParent.ChannelsManager.Channels.Values
            If chnl.HasWatchdogAttribute Then watchdogChannels.Add(chnl)
        Next

        'Loop through devices looking for WatchdogOutput
        For Each dvc As IOSDeviceCore In mDevices.Values
            dvc.SetupWatchdogs(watchdogChannels)
        Next
    End Sub

    Friend Sub SetupClocks()
        For Each dvc As IOSDeviceCore In mDevices.Values
            dvc.Clock.SetupClock()
        Next
    End Sub


    Public ReadOnly Property IsClockSetAllowed() As Boolean
        Get
            Return mIsClockSetAllowed
        End Get
    End Property

    Protected Friend Sub SetIsClockSetAllowed(ByVal value As Boolean)
        mIsClockSetAllowed = value
        ' Logs on every call, even when the value is unchanged.
        MessageRaising.RaiseMessage(SeverityLevel.Info, "C6IOSCORE-0221", String.Format("IsClockSetAllowed={0}", mIsClockSetAllowed))
    End Sub
End Class
