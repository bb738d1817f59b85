' Converts strings to nullable Integer, Decimal, Boolean or Guid values, returning the caller's
' default (Nothing unless one is given) whenever the text cannot be parsed.
Imports System.Runtime.CompilerServices

Friend Class ZZStringConversion
    Private Sub New()
        ' Can't create instances of this object
        MyBase.New()
    End Sub

#Region "String to Numeric Conversion"

    Public Shared Function ConvertStringToInteger(s As String, Optional defaultValue As Integer? = Nothing) As Integer?
        Dim i As Integer
        ' Out-of-range text such as "3000000000" fails TryParse just like "12x", so both return
        ' defaultValue.
        If Integer.TryParse(s, i) Then
            Return i
        Else
            Return defaultValue
        End If
    End Function

    Public Shared Function ConvertStringToDecimal(s As String, Optional defaultValue As Decimal? = Nothing) As Decimal?
        Dim d As Decimal
        If Decimal.TryParse(s, d) Then
            Return d
        Else
            Return defaultValue
        End If
    End Function
#End Region

#Region "String to Boolean Conversion"

    Public Shared Function ConvertStringToBoolean(s As String, Optional defaultValue As Boolean? = Nothing) As Boolean?
        Dim b As Boolean
        ' TryParse only accepts "True" or "False" in any letter case, so "1" or "yes" return
        ' defaultValue.
        If Boolean.TryParse(s, b) Then
            Return b
        Else
            Return defaultValue
        End If
    End Function
#End Region

#Region "String to GUID Conversion"

    Public Shared Function ConvertStringToGuid(s As String, Optional defaultValue As Guid? = Nothing) As Guid?
        ' The Guid constructor throws on Nothing or badly formed text, and the Catch turns either
        ' failure into defaultValue.
        Try
            Return New Guid(s)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function
#End Region

End Class
