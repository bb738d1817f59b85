' Declares one function that returns availability data for a given start date and count.
Namespace SimpleWrappers
    Public Interface IGetAvailabilities
        Function GetAvailabilities(ByVal dtmStartDate As DateTime, ByVal intDataCount As Integer) As CDSMonitorDataArray
    End Interface
End Namespace
