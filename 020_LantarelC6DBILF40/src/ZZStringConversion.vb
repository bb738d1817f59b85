''' <summary>
''' Converts strings to nullable Integer, Decimal, Boolean or Guid values. On failure each method
''' returns the caller's defaultValue, which is Nothing unless one is given, and none of them
''' throws. A private constructor keeps the class from being created, so it is used only through its
''' shared methods.
''' </summary>
Friend Class ZZStringConversion

#Region " Constructors "
    Private Sub New()

    End Sub

#End Region

#Region " Public Shared Methods "

    Public Shared Function ConvertStringToInteger(
                                                ByVal s As String,
                                                Optional ByVal defaultValue As Integer? = Nothing
                                                ) As Integer?

        Dim myInteger As Integer
        ' TryParse returns False for null, blank, non-integer or overflowing text, using the
        ' current culture. For example, "12.5" gives the default.
        If Integer.TryParse(s, myInteger) Then
            ConvertStringToInteger = myInteger
        Else
            ConvertStringToInteger = defaultValue
        End If

        Return ConvertStringToInteger

    End Function

    Public Shared Function ConvertStringToDecimal(
                                                ByVal s As String,
                                                Optional ByVal defaultValue As Decimal? = Nothing
                                                ) As Decimal?

        Dim myDecimal As Decimal
        ' Uses the current culture's number format, so the decimal separator depends on the thread
        ' culture.
        If Decimal.TryParse(s, myDecimal) Then
            ConvertStringToDecimal = myDecimal
        Else
            ConvertStringToDecimal = defaultValue
        End If

    End Function

    Public Shared Function ConvertStringToBoolean(
                                                ByVal s As String,
                                                Optional ByVal defaultValue As Boolean? = Nothing
                                                ) As Boolean?

        Dim myBoolean As Boolean
        ' Accepts only "True" or "False", ignoring case and surrounding whitespace; "1" or "yes"
        ' gives the default.
        If Boolean.TryParse(s, myBoolean) Then
            ConvertStringToBoolean = myBoolean
        Else
            ConvertStringToBoolean = defaultValue
        End If

    End Function

    Public Shared Function ConvertStringToGuid(
                                                ByVal s As String,
                                                Optional ByVal defaultValue As Guid? = Nothing
                                                ) As Guid?

        ' The Guid constructor throws on null or malformed text, and every exception is mapped to
        ' the default.
        Try

            Return New Guid(s)

        Catch ex As Exception

            Return defaultValue

        End Try
    End Function

#End Region

End Class
