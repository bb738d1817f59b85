' Describes a device to code that uses the AutomatedSolutions comm library: identity, labels,
' route path and connect and transaction timeouts are read-only, while the library Device can be
' assigned.
Imports AutomatedSolutions.Win.Comm

Friend Interface IDeviceInfoForASComm
    ReadOnly Property UsesASComm() As Boolean
    ReadOnly Property DeviceID() As Integer
    ReadOnly Property IOSDevice() As IOSDeviceCore
    ReadOnly Property ChannelLabel() As String
    Property ASDevice() As Device
    ReadOnly Property DeviceDescription() As String
    ReadOnly Property DeviceLabel() As String
    ReadOnly Property DeviceRoutePath() As String
    ReadOnly Property DeviceTimeoutConnect() As Integer
    ReadOnly Property DeviceTimeoutTransaction() As Integer
End Interface
