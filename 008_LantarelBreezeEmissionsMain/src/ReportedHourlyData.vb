' Builds the string keys for reported hourly values from the plant code, unit/stack/pipe ID and
' parameter name, with an optional fuel segment. AssembleKey finds the parameter's group by
' integer arithmetic on the enum value, then asks IsFuelTypeRequiredForParamGroup whether that
' group takes a fuel type, which decides between raising a warning and appending the fuel.
Imports System.Text

Imports Lantarel.Common.General

Namespace Lantarel.Breeze.EmissionsMain

    Public Class ReportedHourlyData
        ''' <summary>
        ''' Private constructor; the class is used only through its shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Example: oris 3326, uspID " 1 " and param Flow_Value give rpt:003326.1.FLOW.VALUE, or
        ''' rpt:003326.1.FLOW(OIL).VALUE when a fuel segment is added. A parameter name with no
        ''' underscore, such as Unknown, makes IndexOf return -1 and Substring throw.
        ''' </summary>
        Public Shared Function AssembleKey(ByVal oris As Integer, ByVal uspID As String, ByVal param As ReportedHourlyDataParameterEnum, Optional ByVal fuelType As String = Nothing) As String
            Dim sb As New StringBuilder()
            Dim paramName As String = param.ToString().ToUpper()
            Dim underscorePos As Integer = paramName.IndexOf("_"c)
            sb.Append("rpt:")
            sb.Append(oris.ToString("000000"))
            sb.Append("."c)
            sb.Append(uspID.ToUpper().Trim())
            sb.Append("."c)
            sb.Append(paramName.Substring(0, underscorePos))
            If IsFuelTypeRequiredForParamGroup(GetParamGroupForParam(param)) Xor Not StringRoutines.IsStringNZS(fuelType) Then
                ' When this warning is raised, no fuel segment is appended and the key is still
                ' returned.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0090", "Fuel type code is missing/provided but is/is not required.", _
                                            New String() {"Param=" & CStr(CInt(param)), "FuelType=" & fuelType})
            ElseIf fuelType IsNot Nothing AndAlso fuelType.Length <> 0 Then
                sb.Append("("c)
                sb.Append(fuelType.ToUpper())
                sb.Append(")"c)
            End If
            sb.Append("."c)
            sb.Append(paramName.Substring(underscorePos + 1))
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Only Oil, Gas, OilSO2, GasSO2 and NOxRateAEPerFuel return True.
        ''' </summary>
        Private Shared Function IsFuelTypeRequiredForParamGroup(ByVal paramGroup As ReportedHourlyDataParameterGroupEnum) As Boolean
            Select Case paramGroup
                Case ReportedHourlyDataParameterGroupEnum.Oil, _
                     ReportedHourlyDataParameterGroupEnum.Gas, _
                     ReportedHourlyDataParameterGroupEnum.OilSO2, _
                     ReportedHourlyDataParameterGroupEnum.GasSO2, _
                     ReportedHourlyDataParameterGroupEnum.NOxRateAEPerFuel
                    IsFuelTypeRequiredForParamGroup = True
                Case Else
                    IsFuelTypeRequiredForParamGroup = False
            End Select
        End Function

        <DebuggerStepThrough()> _
        Private Shared Function GetParamGroupForParam(ByVal param As ReportedHourlyDataParameterEnum) As ReportedHourlyDataParameterGroupEnum
            ' Drops the last two digits: (90250005 \ 100) * 100 = 90250000, NOxppm_Sys2.
            Return CType((CInt(param) \ 100) * 100, ReportedHourlyDataParameterGroupEnum)
        End Function
    End Class

End Namespace
