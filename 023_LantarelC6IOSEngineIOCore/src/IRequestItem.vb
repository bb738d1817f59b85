Imports Lantarel.C6.IOS.DataObjects

Public Interface IRequestItem
    ''' <summary>
    ''' Nullable, so an item may carry no channel.
    ''' </summary>
    ReadOnly Property ChannelID() As Integer?

    ReadOnly Property Value() As IOSDataClass

    ReadOnly Property HWAddress() As String
    ReadOnly Property HWQty() As Integer
    ReadOnly Property HWDataType() As HardwareDataTypeID
    ReadOnly Property DASDataType() As HardwareDataTypeID
    ''' <summary>
    ''' The driver's own item for this request item; set by the engine when a request is built.
    ''' </summary>
    Property CommVendorTag() As Object

    Sub OnRequestComplete(ByVal tstamp As DateTime, ByVal succeeded As Boolean)

    ''' <summary>
    ''' Stays True after completion until ResetOnRequestCompleteCalledFlag clears it.
    ''' </summary>
    ReadOnly Property OnRequestCompleteHasBeenCalled() As Boolean

    Sub ResetOnRequestCompleteCalledFlag()
End Interface
