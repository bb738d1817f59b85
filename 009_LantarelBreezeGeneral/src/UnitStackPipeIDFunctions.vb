''' <summary>
''' Classifies IDs by their two-letter prefix alone: CS and MS mark stacks, CP and MP mark pipes,
''' and each narrower test checks one prefix. The tests are case-sensitive, so any other prefix,
''' including lower-case ones, returns False from all of them. A Nothing ID throws a
''' NullReferenceException.
''' </summary>
Public Class UnitStackPipeIDFunctions
    Public Shared Function IsStackOrPipeID(id As String) As Boolean
        Return id.StartsWith("CS") OrElse id.StartsWith("CP") OrElse id.StartsWith("MS") OrElse id.StartsWith("MP")
    End Function
    Public Shared Function IsStackID(id As String) As Boolean
        Return id.StartsWith("MS") OrElse id.StartsWith("CS")
    End Function
    Public Shared Function IsMultipleStackID(id As String) As Boolean
        Return id.StartsWith("MS")
    End Function
    Public Shared Function IsCommonStackID(id As String) As Boolean
        Return id.StartsWith("CS")
    End Function
    Public Shared Function IsPipeID(id As String) As Boolean
        Return id.StartsWith("MP") OrElse id.StartsWith("CP")
    End Function
    Public Shared Function IsMultiplePipeID(id As String) As Boolean
        Return id.StartsWith("MP")
    End Function
    Public Shared Function IsCommonPipeID(id As String) As Boolean
        Return id.StartsWith("CP")
    End Function
End Class
