''' <summary>
''' Realtime message record whose GUID, site ID and class are read-only, while message value,
''' source, destination, state, response values, record source and creation time are settable. The
''' three Update functions each take a CedarDBRealtime and return a Boolean: one for State, one for
''' ResponseXValue, one for both.
''' </summary>
Public Interface IRealtimeMsgRecord

    ReadOnly Property RecordGUID() As Guid?
    ReadOnly Property SiteID() As String
    ReadOnly Property MsgClass() As String

    Property MsgXValue() As String

    Property Source() As String
    Property Destination() As String
    Property State() As String
    Property ResponseXValue() As String

    Property ResponseValue() As String
    Property RecordSource() As String

    Property RecordCreationTime() As DateTime

    Function UpdateState(db As CedarDBRealtime) As Boolean
    Function UpdateResponseXValue(ByVal objDB As CedarDBRealtime) As Boolean
    Function UpdateStateAndResponseXValue(ByVal objDB As CedarDBRealtime) As Boolean
End Interface
