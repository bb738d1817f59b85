Imports Lantarel.C6.IOS.DataObjects

Public Interface IRequestItem
    ''' <summary>
    ''' Nullable, so an item may carry no channel.
    ''' </summary>
    ReadOnly Property ChannelID() As Integer?

    ReadOnly Property Value() As IOSDataClass

    Sub OnRequestComplete(ByVal tstamp As DateTime, ByVal succeeded As Boolean)

    ''' <summary>
    ''' Stays True after completion until ResetOnRequestCompleteCalledFlag clears it.
    ''' </summary>
    ReadOnly Property OnRequestCompleteHasBeenCalled() As Boolean

    Sub ResetOnRequestCompleteCalledFlag()
End Interface
