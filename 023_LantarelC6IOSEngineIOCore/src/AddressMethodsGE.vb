''' <summary>
''' Splits GE register addresses into a two-character type prefix and a number, for example "%R105"
''' into "%R" and 105, and rebuilds them by concatenation; the private constructor leaves only the
''' shared members in use.
''' </summary>
Public Class AddressMethodsGE
    Private Sub New()

    End Sub

    Public Shared Function BuildGEAddress(ByVal registerType As String, _
                                          ByVal registerNumber As Integer) As String
        Return registerType & registerNumber
    End Function

    Public Shared Function GetRegisterType(ByVal hwAddress As String) As String
        If String.IsNullOrEmpty(hwAddress) OrElse hwAddress.Length < 2 Then Return Nothing

        ' Only the first two characters are uppercased and compared, so "%r12" yields "%R".
        hwAddress = hwAddress.Substring(0, 2).ToUpper

        Select Case hwAddress
            Case "%R", _
                 "%M", _
                 "%T", _
                 "%W"

                Return hwAddress

            Case Else

                Return Nothing
        End Select
    End Function

    Public Shared Function GetRegisterNumber(ByVal hwAddress As String) As Integer
        Dim n As Integer = -1
        If String.IsNullOrEmpty(hwAddress) = False AndAlso hwAddress.Length >= 2 Then
            ' The text after the prefix is trimmed before parsing, so "%R 105" gives 105.
            Integer.TryParse(hwAddress.Substring(2).Trim, n)
        End If
        Return n
    End Function

End Class
