'---------------------------------------------------------------------------
Public Class QueueUpdatedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Both values are set once by the Friend constructor and have no setters, so event handlers
    ''' can only read them.
    ''' </summary>
    Private mDeviceID As Integer
    Private mReasonForUpdate As QueueUpdateReason

    Friend Sub New(ByVal deviceID As Integer, ByVal reason As QueueUpdateReason)
        mDeviceID = deviceID
        mReasonForUpdate = reason
    End Sub

    Public ReadOnly Property DeviceID() As Integer
        Get
            Return mDeviceID
        End Get
    End Property

    Public ReadOnly Property ReasonForUpdate() As QueueUpdateReason
        Get
            Return mReasonForUpdate
        End Get
    End Property

End Class
