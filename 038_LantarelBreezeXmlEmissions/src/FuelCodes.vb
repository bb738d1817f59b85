''' <summary>
''' Conversions for fuel codes.
''' </summary>
Public Class FuelCodes

    ''' <summary>
    ''' Private constructor prevents instances; the class exposes only shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function StringToHourlyFuelFlowFuelCodeType(ByVal fuelCode As String) As HourlyFuelFlowFuelCodeType
        Try
            ' Case is ignored, and any parse failure, including null or empty input, is rethrown
            ' as an ArgumentException naming the bad code.
            Return CType([Enum].Parse(GetType(HourlyFuelFlowFuelCodeType), fuelCode, True), HourlyFuelFlowFuelCodeType)
        Catch ex As Exception
            Throw New ArgumentException(String.Format("'{0}' is not a valid HourlyFuelFlowFuelCodeType. [BXEM-0002]", fuelCode), ex)
        End Try
    End Function

End Class
