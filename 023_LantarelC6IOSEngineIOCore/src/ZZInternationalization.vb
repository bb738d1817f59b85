''' <summary>
''' Reads a true/false flag from text that may start with {{key}} markers, and strips such markers
''' from display text. ConvertFirstDigitInStringToBool decides by the first digit after the last
''' marker and defaults to True. StripStringKey removes each complete {{...}} span. RunUnitTests,
''' built only in DEBUG, asserts the expected results of both.
''' </summary>
Public Class ZZInternationalization
    Private Sub New()
    End Sub

    Shared Sub New()
    End Sub

#If (DEBUG) Then
    <Conditional("DEBUG")>
    Public Shared Sub RunUnitTests()
        Debug.Assert(ConvertFirstDigitInStringToBool(Nothing), "ZZ-0087")
        Debug.Assert(ConvertFirstDigitInStringToBool(""), "ZZ-0088")
        Debug.Assert(ConvertFirstDigitInStringToBool("1"), "ZZ-0089")
        Debug.Assert(Not ConvertFirstDigitInStringToBool("0"), "ZZ-0090")
        Debug.Assert(ConvertFirstDigitInStringToBool("abc"), "ZZ-0091")
        Debug.Assert(ConvertFirstDigitInStringToBool("{{abc}}"), "ZZ-0092")
        Debug.Assert(Not ConvertFirstDigitInStringToBool("{{abc}}0"), "ZZ-0093")
        Debug.Assert(ConvertFirstDigitInStringToBool("{{abc}}1"), "ZZ-0094")
        Debug.Assert(StripStringKey("{{somekey}}thetext") = "thetext", "ZZ-0095")
        Debug.Assert(StripStringKey("abc{{somekey}}thetext") = "abcthetext", "ZZ-0096")
        Debug.Assert(StripStringKey("abc {{somekey}}thetext") = "abc thetext", "ZZ-0097")
    End Sub
#End If

    <DebuggerStepThrough()>
    Public Shared Function IsOkToLocalizeText() As Boolean
        Return InStr("1", "{{") = 0
    End Function

    <DebuggerStepThrough()>
    Public Shared Function IsEnglish() As Boolean
        Return ConvertFirstDigitInStringToBool("1")
    End Function

    <DebuggerStepThrough()>
    Public Shared Function IsNonEnglish() As Boolean
        Return ConvertFirstDigitInStringToBool("0")
    End Function

    ''' <summary>
    ''' Blank input and text with no digit read as True; plain numeric text goes through CBool, so
    ''' any nonzero number is True.
    ''' </summary>
    Public Shared Function ConvertFirstDigitInStringToBool(s As String) As Boolean
        If String.IsNullOrEmpty(s) Then
            Return True
        ElseIf s = "1" Then
            Return True
        ElseIf s = "0" Then
            Return False
        ElseIf IsNumeric(s) Then
            Return CBool(s)
        Else
            ' Only the text after the last "}}" is scanned, so digits inside a key are ignored:
            ' "{{abc}}0" leaves "0", which gives False.
            Dim keyEndPos As Integer = InStrRev(s, "}}")
            If keyEndPos <> 0 Then
                s = Mid(s, keyEndPos + 2)
            End If

            Dim i, charCode As Integer
            ' The first digit decides: code 48 is "0" and gives False, codes 49 to 57 are "1" to
            ' "9" and give True.
            For i = 1 To Len(s)
                charCode = Asc(Mid(s, i, 1))
                If charCode = 48 Then
                    Return False
                End If
                If charCode >= 49 And charCode <= 57 Then
                    Return True
                End If
            Next
            Return True
        End If
    End Function

    Public Shared Function StripStringKey(s As String) As String
        Dim keyStartPos As Integer
        ' Each pass cuts out the first complete {{...}} span, so "abc{{k}}x" becomes "abcx"; a
        ' "{{" with no "}}" after it ends the loop and the text from there on is kept.
        Do
            keyStartPos = InStr(s, "{{")
            If keyStartPos <> 0 Then
                Dim keyEndPos As Integer = InStr(keyStartPos, s, "}}")
                If keyEndPos <> 0 And keyEndPos > keyStartPos Then
                    s = Left(s, keyStartPos - 1) & Mid(s, keyEndPos + 2)
                Else
                    Exit Do
                End If
            End If
        Loop While keyStartPos <> 0
        Return s
    End Function

End Class
