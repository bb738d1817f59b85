Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.IO

Friend Class ZZStringMethods

    Private Sub New()
        ' Can't create instances of this object
    End Sub

    ''' <summary>
    ''' Conditional("DEBUG") removes calls to this method from builds without DEBUG defined.
    ''' </summary>
    <Conditional("DEBUG")>
    Public Shared Sub RunUnitTests()
        '
        ' Assert strips the quotes OK
        '
        Debug.Assert(StripQuotes(Nothing) Is Nothing, "ZZ-0102")
        Debug.Assert(StripQuotes("abc") = "abc", "ZZ-0103")                     ' Nothing to do here
        Debug.Assert(StripQuotes("""abc""") = "abc", "ZZ-0104")                 ' Strips leading and trailing quotes
        Debug.Assert(StripQuotes("""abc") = "abc", "ZZ-0105")                   ' Strips leading quote
        Debug.Assert(StripQuotes("abc""") = "abc", "ZZ-0106")                   ' Strips trailling quote
        Debug.Assert(StripQuotes("abc""def") = "abc""def", "ZZ-0107")           ' Leading & trailing quotes not found; leave alone
        Debug.Assert(StripQuotes(" ""abc"" ") = " ""abc"" ", "ZZ-0108")         ' Leading/trailing space mitigates strip
    End Sub

#Region "Assorted checks and parsing"

    <Obsolete("Use String.IsNullOrEmpty instead")>
    <DebuggerStepThrough()>
    Public Shared Function IsStringNZ(s As String) As Boolean
        ' Returns True for Nothing or "".
        Return String.IsNullOrEmpty(s)
    End Function

    <Obsolete("Use String.IsNullOrEmpty instead")>
    <DebuggerStepThrough()>
    Public Shared Function IsStringNZ(o As Object) As Boolean
        '
        ' Return TRUE if the object is nothing or its string form is an empty string
        '
        ' (This overload exists so that we don't fall back to using IsStringNZ(ToString(o)). This
        ' would be bad for, e.g. an Integer = 0; ToString would convert it to an empty string; and, 
        ' 0 is an entirely valid value.)
        '
        If o Is Nothing Then
            Return True
        Else
            Return String.IsNullOrEmpty(o.ToString())
        End If
    End Function

    ''' <summary>
    ''' The If yields 0 or 1, which converts to False or True. The result is True for Nothing, "" or
    ''' whitespace only.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Shared Function IsStringNZS(s As String) As Boolean
        '
        ' Return TRUE if the string is nothing, an empty string, or consists solely of whitespace
        '
        Return If(Not String.IsNullOrEmpty(s) AndAlso s.Trim().Length() <> 0, 0, 1)
    End Function

    <DebuggerStepThrough()>
    Public Shared Function IsStringNZS(o As Object) As Boolean
        '
        ' Return TRUE if the string is nothing, an empty string, or consists solely of whitespace
        '
        If o Is Nothing Then
            Return True
        Else
            Dim s As String = o.ToString()
            Return If(Not String.IsNullOrEmpty(s) AndAlso s.Trim().Length() <> 0, 0, 1)
        End If
    End Function

    ''' <summary>
    ''' maxLength must not be negative; otherwise Substring throws for any non-null string.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Shared Function TruncateString(s As String, maxLength As Integer) As String
        '
        ' Truncate the string to the specified length
        '
        If s Is Nothing Then
            '
            ' Nothing to do; return nothing
            '
            Return Nothing

        ElseIf s.Length() > maxLength Then
            '
            ' Otherwise, leftmost chars only
            '
            Return s.Substring(0, maxLength)
        Else
            '
            ' Return string unchanged
            '
            Return s
        End If
    End Function

    <DebuggerStepThrough()>
    Public Shared Function ExtractFirstFewCharsFromStringAndAddEllipsis(s As String, maxChars As Integer) As String
        ' The result can be up to maxChars + 3 characters long, e.g. ("abcdef", 3) gives "abc...".
        ' Nothing and "" are returned as passed.
        Return If(
                    String.IsNullOrEmpty(s),
                    s,
                    If(
                        s.Length <= maxChars,
                        s,
                        s.Substring(0, maxChars) & "..."
                    ))
    End Function

#End Region

#Region "Enclosed strings are found in the InputText"

    ''' <summary>
    ''' With '|': "a|x|b" gives "x", "a|xb" gives the unclosed rest "xb", and text without '|' gives
    ''' "". startIndex must lie within the text or IndexOf throws.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Shared Function ExtractEnclosedString(inputText As String, prefixAndSuffix As Char, Optional startIndex As Integer = 0, Optional caseSensitive As Boolean = True) As String
        '
        ' e.g. text<123>more text
        '       ^   ^
        '       |   |
        '      prefix and suffix are the same
        '
        ' Return the string enclosed within the prefix and suffix (without the prefix and suffix)
        ' e.g. would return '123' in the example immediately above.
        '
        Dim s As String = inputText
        Dim startPos As Integer
        Dim i1, i2 As Integer

        If String.IsNullOrEmpty(inputText) Then
            '
            ' Nothing to extract
            '
            Return ""
        End If

        ' The upper-cased copy is used only for searching. The result is cut from inputText, so
        ' its original case is kept.
        If Not caseSensitive Then
            '
            ' Ensure case insensitive comparisions (both the text and the enclosing characters are the same)
            '
            s = inputText.ToUpper()
            prefixAndSuffix = Char.ToUpper(prefixAndSuffix)
        End If

        ' Locate the starting position
        '
        i1 = s.IndexOf(prefixAndSuffix, startIndex)

        If i1 = -1 Then
            Return ""
        End If

        '
        ' Locate the terminating position
        '
        startPos = i1 + 1
        i2 = s.IndexOf(prefixAndSuffix, startPos)

        If i2 = -1 Then
            Return inputText.Substring(startPos)
        Else
            Return inputText.Substring(startPos, i2 - startPos)
        End If
    End Function

    ''' <summary>
    ''' With '&lt;' and '&gt;': "a&lt;x&gt;b" gives "x" and "a&lt;xb" gives "xb". startIndex must
    ''' lie within the text.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Shared Function ExtractEnclosedString(inputText As String, prefix As Char, suffix As Char, Optional startIndex As Integer = 0, Optional caseSensitive As Boolean = True) As String
        '
        ' e.g. text<123>more text
        '       ^   ^
        '       |   |
        '      prefix and suffix are different
        '
        ' Return the string enclosed within the prefix and suffix (without the prefix and suffix)
        ' e.g. would return '123' in the example immediately above.
        '
        Dim s As String = inputText
        Dim startPos As Integer
        Dim i1, i2 As Integer

        If String.IsNullOrEmpty(inputText) Then
            '
            ' Nothing to extract
            '
            Return ""
        End If

        If Not caseSensitive Then
            '
            ' Ensure case insensitive comparisions (both the text and the enclosing characters are the same)
            '
            s = inputText.ToUpper()
            prefix = Char.ToUpper(prefix)
            suffix = Char.ToUpper(suffix)
        End If

        ' Locate the starting position
        '
        i1 = s.IndexOf(prefix, startIndex)

        If i1 = -1 Then
            Return ""
        End If

        '
        ' Locate the terminating position
        '
        startPos = i1 + 1
        i2 = s.IndexOf(suffix, startPos)

        If i2 = -1 Then
            '
            ' Ooops; not closed
            '
            Return inputText.Substring(startPos)
        Else
            Return inputText.Substring(startPos, i2 - startPos)
        End If
    End Function

    ''' <summary>
    ''' e.g. "My [t]abc[/t] rest" with prefix "[t]" and suffix "[/t]" gives "abc" and
    ''' nextIndexInString 13. The prefix is at 3, the text starts at 6, and the suffix at 9 adds its
    ''' 4 characters. nextIndexInString stays -1 unless the suffix is found.
    ''' </summary>
    Public Shared Function ExtractEnclosedString(inputText As String, prefix As String, Optional suffix As String = "", Optional startIndex As Integer = 0, Optional ByRef nextIndexInString As Integer = -1, Optional caseSensitive As Boolean = True) As String
        '
        ' Return the string enclosed within the prefix and suffix (without the prefix and suffix)
        ' e.g. would return 'abc' in 'My text [tag]abc[/tag] goes here'
        '
        ' The function will exit immediately once the terminating string (suffix) is found.
        '
        ' If provided, the position of the next index in the source string will be returned in
        ' the NextIndex parameter.
        '
        ' If the prefix is not found, then '' will be returned; if the suffix is not found, then
        ' the remainder of the string after the prefix will be returned.
        '
        Dim s As String = inputText
        Dim startPos As Integer
        Dim i1, i2 As Integer

        nextIndexInString = -1

        If String.IsNullOrEmpty(inputText) OrElse String.IsNullOrEmpty(prefix) Then
            '
            ' Nothing to extract
            '
            Return ""
        End If

        ' With an empty suffix the prefix also closes the value, e.g. "a#x#b" with "#" gives "x".
        If String.IsNullOrEmpty(suffix) Then
            '
            ' No terminator; just use the prefix
            '
            suffix = prefix

        End If

        If Not caseSensitive Then
            '
            ' Ensure case insensitive comparisions (both the text and the enclosing characters are the same)
            '
            s = inputText.ToUpper()
            prefix = prefix.ToUpper()
            suffix = suffix.ToUpper()
        End If

        ' Locate the starting position
        '
        i1 = s.IndexOf(prefix, startIndex)

        If i1 = -1 Then
            Return ""
        End If

        '
        ' Locate the terminating position
        '
        startPos = i1 + prefix.Length
        i2 = s.IndexOf(suffix, startPos)

        If i2 = -1 Then
            Return inputText.Substring(startPos)
        Else
            '
            ' Provide the next index in the string (if suffix is more than one char long, then add its size to the position)
            '
            nextIndexInString = i2 + suffix.Length

            Return inputText.Substring(startPos, i2 - startPos)
        End If
    End Function
#End Region

#Region "Quotes and single quotes"

    ''' <summary>
    ''' Removes at most one quote from each end, and a lone quote becomes "". Left$ and Right$ treat
    ''' Nothing as "", so Nothing comes back unchanged.
    ''' </summary>
    Public Shared Function StripQuotes(strText As String) As String
        '
        ' Strip leading and trailing quotes (if present) from the string passed
        '
        If Left$(strText, 1) = """" Then strText = Mid$(strText, 2)
        If Right$(strText, 1) = """" Then strText = Left$(strText, Len(strText) - 1)

        Return strText
    End Function

    ''' <summary>
    ''' Same rules as StripQuotes, applied to the ' character.
    ''' </summary>
    Public Shared Function StripSingleQuotes(strText As String) As String
        '
        ' Strip leading and trailing single quotes (if present) in the string passed
        '
        If Left$(strText, 1) = "'" Then strText = Mid$(strText, 2)
        If Right$(strText, 1) = "'" Then strText = Left$(strText, Len(strText) - 1)

        Return strText
    End Function

#End Region

#Region "Xml Comments"

    ''' <summary>
    ''' xmlText must not be Nothing. Comments are removed from left to right until only an unclosed one, if any, remains.
    ''' </summary>
    Public Shared Function RemoveXmlComments(xmlText As String) As String
        '
        ' <!-- comments -->
        '
        Dim i1, i2 As Integer

        i1 = xmlText.IndexOf("<!--")
        If i1 < 0 Then
            Return xmlText
        End If

        ' Each pass removes one comment together with a CRLF that directly follows it, so a
        ' comment on its own line leaves no blank line.
        Do While i1 >= 0
            ' Locate the end of the comment
            '
            i2 = xmlText.IndexOf("-->", i1)
            If i2 < 0 Then Exit Do
            i2 += 3

            ' Detect and remove a trailing CRLF
            '
            If xmlText.Substring(i2).StartsWith(vbCrLf) Then
                '
                ' Yes; bump the ending comment position past the CRLF terminator
                '
                i2 += vbCrLf.Length()
            End If

            ' e.g. "a<!--x-->" + CRLF + "b": i1 = 1, i2 = 9 past "-->", then 11 past the CRLF.
            ' Removing 10 characters leaves "ab".
            xmlText = xmlText.Remove(i1, i2 - i1)

            ' Attempt to locate characters in the remainder of the string
            '
            i1 = xmlText.IndexOf("<!--", i1)
        Loop

        Return xmlText
    End Function

    Public Shared Sub RemoveXmlCommentsFromFile(filename As String)
        Dim s As String = File.ReadAllText(filename)
        s = RemoveXmlComments(s)

        ' The file is rewritten in place with File.WriteAllText's default encoding, UTF-8 without
        ' a byte order mark, whatever encoding it was read in.
        File.WriteAllText(filename, s)
    End Sub

#End Region

#Region "String Builder / Exception"

    ''' <summary>
    ''' Each inner exception is indented four spaces more than its parent, one message per line. sb
    ''' must not be Nothing.
    ''' </summary>
    Public Shared Sub AddExceptionToStringBuilder(sb As StringBuilder, ex As Exception, Optional indent As String = "")
        '
        ' Recursvely create a string builder with exception details
        '
        If ex Is Nothing Then Exit Sub

        sb.Append(indent)
        sb.AppendLine(ex.Message)

        If ex.InnerException IsNot Nothing Then
            AddExceptionToStringBuilder(sb, ex.InnerException, indent & "    ")
        End If
    End Sub

#End Region

End Class
