''' <summary>
''' Where the device's requests go: the ASComm channel that carries it and the queue path it
''' shares with other devices.
''' </summary>
Partial Public Class IOSDeviceCore

    ''' <summary>
    ''' All devices of one driver share one ASComm channel.
    ''' </summary>
    Private ReadOnly Property IDeviceInfoForASComm_ChannelLabel As String Implements IDeviceInfoForASComm.ChannelLabel
        Get
            Return mDriverName
        End Get
    End Property

    ''' <summary>
    ''' The route path for ASComm drivers, else the connection text. Devices with the same driver
    ''' and path share queues.
    ''' </summary>
    Public ReadOnly Property QueueTargetPath As String
        Get
            If UsesASComm Then Return DirectCast(Me, IDeviceInfoForASComm).DeviceRoutePath
            Return mConnection
        End Get
    End Property

End Class
