''' <summary>
''' Writes a string value on behalf of a requestor and returns whether it succeeded.
''' </summary>
Public Interface IChannelWriter
    Function Write(ByVal requestor As String, ByVal value As String) As Boolean
End Interface
