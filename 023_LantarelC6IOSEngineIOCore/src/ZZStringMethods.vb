Imports System.IO
Imports System.Text

Friend Module ZZStringMethods
    ''' <summary>
    ''' Compiled only in DEBUG builds; calls vanish otherwise. The asserts fix the StripQuotes
    ''' rules: each end is stripped on its own, inner quotes stay, and a leading or trailing space
    ''' blocks stripping.
    ''' </summary>
    <Conditional("DEBUG")> _
    Public Sub RunUnitTests()
        Debug.Assert(StripQuotes(Nothing) Is Nothing, "ZZ-0102")
        Debug.Assert(StripQuotes("abc") = "abc", "ZZ-0103")
        Debug.Assert(StripQuotes("""abc""") = "abc", "ZZ-0104")
        Debug.Assert(StripQuotes("""abc") = "abc", "ZZ-0105")
        Debug.Assert(StripQuotes("abc""") = "abc", "ZZ-0106")
        Debug.Assert(StripQuotes("abc""def") = "abc""def", "ZZ-0107")
        Debug.Assert(StripQuotes(" ""abc"" ") = " ""abc"" ", "ZZ-0108")
    End Sub

    <DebuggerStepThrough()> _
    <System.Obsolete("Use String.IsNullOrEmpty instead")>
    Public Function IsStringNZ(ByVal s As String) As Boolean
        ' True means null or empty, so True signals no content.
        Return String.IsNullOrEmpty(s)
    End Function

    <DebuggerStepThrough()> _
    <System.Obsolete("Use String.IsNullOrEmpty instead")>
    Public Function IsStringNZ(ByVal o As Object) As Boolean
        If o Is Nothing Then
            Return True
        End If
        ' ToString may yield Nothing, which IsNullOrEmpty treats as empty.
        Dim s As String = o.ToString
        Return String.IsNullOrEmpty(s)
    End Function

    ''' <summary>
    ''' Returns true if the string is null, empty, or consists entirely of whitespace.
    ''' </summary>
    ''' <param name="s">The string to test</param>
    ''' <returns>True if the string is null, empty, or consists entirely of whitespace</returns>
    ''' <remarks>This is a handy method that can be used to supplement String.IsNullOrEmpty.</remarks>
    <DebuggerStepThrough()> _
    Public Function IsStringNZS(ByVal s As String) As Boolean
        ' Trim removes all whitespace, so a string of only tabs or line breaks also counts as
        ' empty.
        Return (String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0)
    End Function

    ''' <summary>
    ''' Returns true if object is null or if its string representation is null, empty, or consists entirely of whitespace.
    ''' </summary>
    ''' <param name="o">The object to test.</param>
    ''' <returns>True if object is null or if its string representation is null, empty, or consists entirely of whitespace.</returns>
    ''' <remarks>This is a handy method that can be used to supplement String.IsNullOrEmpty.</remarks>
    <DebuggerStepThrough()> _
    Public Function IsStringNZS(ByVal o As Object) As Boolean
        If o Is Nothing Then
            Return True
        End If

        Dim s As String = o.ToString
        Return (String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0)
    End Function

    ''' <summary>
    ''' Truncates a string to the specified length or returns the string if it's shorter. Does not add ellipsis.
    ''' </summary>
    ''' <param name="s">The string</param>
    ''' <param name="maxLength">The maximum length</param>
    ''' <returns>The guaranteed-shorter-than or equal-to string</returns>
    <DebuggerStepThrough()> _
    Public Function TruncateString(ByVal s As String, ByVal maxLength As Int32) As String
        If s Is Nothing Then
            Return Nothing
        ElseIf s.Length > maxLength Then
            Return s.Substring(0, maxLength)
        Else
            Return s
        End If
    End Function

    ''' <summary>
    ''' Extracts the first few characters of a string and adds ellipsis if it is longer than the given length
    ''' </summary>
    ''' <param name="s">The string to handle</param>
    ''' <param name="maxChars">The max number of chars to return before ellipsis is added</param>
    ''' <returns>String such as "ABC ABC AB..."</returns>
    ''' <remarks>
    ''' Returns Nothing if s is Nothing.
    ''' Returns empty string if s is empty string.
    ''' Returns a string of maxChars or fewer unchanged.
    ''' Does not remove trailing spaces or skip leading spaces.</remarks>
    <DebuggerStepThrough()> _
    Public Function ExtractFirstFewCharsFromStringAndAddEllipsis(ByVal s As String, ByVal maxChars As Integer) As String
        If String.IsNullOrEmpty(s) Then
            Return s
        ElseIf s.Length > maxChars Then
            ' The result can be three characters longer than maxChars: "ABCDEFG" with 4 gives
            ' "ABCD...".
            Return s.Substring(0, maxChars) & "..."
        Else
            Return s
        End If
    End Function


    ''' <summary>
    ''' Extracts part of a string that's enclosed within a pair of symbols
    ''' </summary>
    ''' <param name="InputText">The text such as "MESSAGE <DATA> ABC </DATA> MORE TEXT"</param>
    ''' <param name="prefixAndSuffix">The symbol that surrounds the subs tring</param>
    ''' <param name="startIndex">Normally 0</param>
    ''' <param name="caseSensitive">If equal sign cmp is used, pass true (which is the default); otherwise pass false to use upper case cmp</param>
    ''' <returns>String such as "POWERCYCLE"</returns>
    ''' <remarks>
    ''' Returns zls if inputtext is null or empty.
    ''' Returns zls if inputtext does not contain the prefix.
    ''' Returns everything past the prefix if the closing suffix is not found. An alternative is to return zls.
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Function ExtractEnclosedString(ByVal inputText As String, ByVal prefixAndSuffix As Char, Optional ByVal startIndex As Integer = 0, Optional ByVal caseSensitive As Boolean = True) As String
        Dim TaggedText As String = inputText
        If String.IsNullOrEmpty(inputText) Then
            Return ""
        End If

        'Prepare for case insensitive searching mode
        If caseSensitive = False Then
            ' Only the search copy is upper-cased. Substrings are cut from inputText, so the
            ' result keeps its original case.
            TaggedText = inputText.ToUpper
            prefixAndSuffix = Char.ToUpper(prefixAndSuffix)
        End If

        'Look for opening tag
        Dim posBegin As Integer = TaggedText.IndexOf(prefixAndSuffix, startIndex)
        If posBegin = -1 Then
            'Opening tag not found
            Return ""
        End If
        ' Skip the opening symbol. For example, "a|xy|b" with "|" yields "xy".
        posBegin += 1

        'Look for closing tag
        Dim posEnd As Integer = TaggedText.IndexOf(prefixAndSuffix, posBegin)
        If posEnd = -1 Then
            'Ending tag not found; get remainder of string
            Return inputText.Substring(posBegin)
        Else
            'Get bracketed substring
            Return inputText.Substring(posBegin, posEnd - posBegin)
        End If
    End Function

    ''' <summary>
    ''' Extracts part of a string that's enclosed within a pair of symbols
    ''' </summary>
    ''' <param name="InputText">The text such as "MESSAGE <DATA> ABC </DATA> MORE TEXT"</param>
    ''' <param name="prefix">The symbol that occurs at the start of the subs tring</param>
    ''' <param name="suffix">The symbol that occurs at the end of the subs tring</param>
    ''' <param name="startIndex">Normally 0</param>
    ''' <param name="caseSensitive">If equal sign cmp is used, pass true (which is the default); otherwise pass false to use upper case cmp</param>
    ''' <returns>String such as "POWERCYCLE"</returns>
    ''' <remarks>
    ''' Returns zls if inputtext is null or empty.
    ''' Returns zls if inputtext does not contain the prefix.
    ''' Returns everything past the prefix if the closing suffix is not found. An alternative is to return zls.
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Function ExtractEnclosedString(ByVal inputText As String, ByVal prefix As Char, ByVal suffix As Char, Optional ByVal startIndex As Integer = 0, Optional ByVal caseSensitive As Boolean = True) As String
        Dim TaggedText As String = inputText
        If String.IsNullOrEmpty(inputText) Then
            Return ""
        End If

        'Prepare for case insensitive searching mode
        If caseSensitive = False Then
            ' Search uses the upper-case copy; the result is cut from inputText and keeps its
            ' case.
            TaggedText = inputText.ToUpper
            prefix = Char.ToUpper(prefix)
            suffix = Char.ToUpper(suffix)
        End If

        'Look for opening tag
        Dim posBegin As Integer = TaggedText.IndexOf(prefix, startIndex)
        If posBegin = -1 Then
            'Opening tag not found
            Return ""
        End If
        posBegin += 1

        'Look for closing tag
        Dim posEnd As Integer = TaggedText.IndexOf(suffix, posBegin)
        ' An unclosed prefix returns all remaining text: "(abc" with "(" and ")" gives "abc".
        If posEnd = -1 Then
            'Ending tag not found; get remainder of string
            Return inputText.Substring(posBegin)
        Else
            'Get bracketed substring
            Return inputText.Substring(posBegin, posEnd - posBegin)
        End If
    End Function

    ''' <summary>
    ''' Extracts part of a string that's enclosed within a pair of strings
    ''' </summary>
    ''' <param name="inputText">The text such as "MESSAGE <DATA> ABC </DATA> MORE TEXT"</param>
    ''' <param name="prefix">The string that occurs at the start of the substring. Suffix will be set to this string if suffix is not given.</param>
    ''' <param name="suffix">The string that occurs at the end of the substring. In our example, the prefix should be "<DATA>" and the suffix "</DATA>".</param>
    ''' <param name="startIndex">Normally 0</param>
    ''' <param name="nextIndexInString">Index immediately after suffix</param>
    ''' <param name="caseSensitive">If equal sign cmp is used, pass true (which is the default); otherwise pass false to use upper case cmp</param>
    ''' <returns>String such as "POWERCYCLE"</returns>
    ''' <remarks>
    ''' Returns zls if inputtext is null or empty.
    ''' Returns zls if inputtext does not contain the prefix or if the prefix is null or empty.
    ''' Returns everything past the prefix if the closing suffix is not found. An alternative is to return zls.
    ''' </remarks>
    Public Function ExtractEnclosedString(ByVal inputText As String, ByVal prefix As String, Optional ByVal suffix As String = "", Optional ByVal startIndex As Integer = 0, Optional ByRef nextIndexInString As Integer = -1, Optional ByVal caseSensitive As Boolean = True) As String
        Dim TaggedText As String = inputText
        ' Reset first so that every early return, and the unclosed-tag case, leaves -1.
        nextIndexInString = -1 'Set to default
        If String.IsNullOrEmpty(inputText) OrElse String.IsNullOrEmpty(prefix) Then
            Return ""
        End If

        If String.IsNullOrEmpty(suffix) Then
            ' A single tag string then both opens and closes, as "*" does around "*x*".
            suffix = prefix
        End If

        'Prepare for case insensitive searching mode
        If caseSensitive = False Then
            TaggedText = inputText.ToUpper
            prefix = prefix.ToUpper
            suffix = suffix.ToUpper
        End If

        'Look for opening tag
        Dim posBegin As Integer = TaggedText.IndexOf(prefix, startIndex)
        If posBegin = -1 Then
            'Opening tag not found
            Return ""
        End If
        ' Example: "MESSAGE <DATA> ABC </DATA> MORE" with "<DATA>" and "</DATA>" starts at 14 and
        ' ends at 19. It returns " ABC " and sets nextIndexInString to 26.
        posBegin += prefix.Length

        'Look for closing tag
        Dim posEnd As Integer = TaggedText.IndexOf(suffix, posBegin)
        If posEnd = -1 Then
            'Ending tag not found; get remainder of string
            Return inputText.Substring(posBegin)
        Else
            'Get bracketed substring
            nextIndexInString = posEnd + suffix.Length
            Return inputText.Substring(posBegin, posEnd - posBegin)
        End If
    End Function


    ''' <summary>
    ''' Strips leading and trailing quotes and returns a string. Does not strip single quotes.
    ''' </summary>
    ''' <param name="strText">A string.</param>
    ''' <returns>Returns Null if strText is Null, removes quotes if strText starts with " and ends with ".</returns>
    ''' <remarks>
    ''' Does not strip a leading single quote or remove singles in the string.
    ''' Does not perform recursive processing.
    ''' Does not left or right trim the input or output strings.
    ''' </remarks>
    Public Function StripQuotes(ByVal strText As String) As String
        ' Left and Right treat Nothing as empty, so Nothing comes back unchanged. A lone quote
        ' becomes "".
        If Left(strText, 1) = Chr(34) Then
            strText = Mid$(strText, 2)
        End If

        If Right(strText, 1) = Chr(34) Then
            strText = Left$(strText, Len(strText) - 1)
        End If

        Return strText
    End Function

    ''' <summary>
    ''' Follows the same rules as StripQuotes, but for an apostrophe at either end.
    ''' </summary>
    Public Function StripSingleQuotes(ByVal strText As String) As String
        If Left(strText, 1) = "'" Then
            strText = Mid$(strText, 2)
        End If

        If Right(strText, 1) = "'" Then
            strText = Left$(strText, Len(strText) - 1)
        End If

        Return strText
    End Function

    ''' <summary>
    ''' Returns new xml text string with comments removed.
    ''' </summary>
    ''' <param name="xmlText">An XL string of xml info.</param>
    Public Function RemoveXmlComments(ByVal xmlText As String) As String
        ' xmlText must not be Nothing, or IndexOf throws NullReferenceException.
        Dim startIndex As Integer = xmlText.IndexOf("<!--")

        'If there are no comments, return original string
        If startIndex < 0 Then
            Return xmlText
        End If

        Do While startIndex >= 0
            'Look for end of comment ("-->"). Skip terminating "-->" and carriage returns/line feed if any
            Dim endIndex As Integer = xmlText.IndexOf("-->", startIndex)
            If endIndex = -1 Then Exit Do
            endIndex += 3
            ' Only a CRLF pair directly after the comment is removed; a lone LF stays. For
            ' example, "<a/><!--x-->" + CRLF + "<b/>" gives "<a/><b/>".
            If xmlText.Substring(endIndex).StartsWith(vbCrLf) Then
                endIndex += vbCrLf.Length
            End If

            'Remove comment from text
            xmlText = xmlText.Remove(startIndex, endIndex - startIndex)

            'Get start index of next comment
            startIndex = xmlText.IndexOf("<!--", startIndex)
        Loop

        Return xmlText
    End Function

    ''' <summary>
    ''' Removes comments from xml text file
    ''' </summary>
    ''' <param name="filename">Name of file to handle</param>
    Public Sub RemoveXmlCommentsFromFile(ByVal filename As String)
        ' The file is overwritten in place. WriteAllText writes UTF-8, whatever encoding the
        ' original used.
        Dim s As String = File.ReadAllText(filename)
        s = RemoveXmlComments(s)
        File.WriteAllText(filename, s)
    End Sub

    Public Sub AddExceptionToStringBuilder(ByVal sb As StringBuilder, ByVal ex As Exception, Optional ByVal indent As String = "")
        ' A null ex appends nothing, which also ends the recursion.
        If ex Is Nothing Then Return
        sb.Append(indent)
        sb.AppendLine(ex.Message)

        If (ex.InnerException IsNot Nothing) Then
            ' Each inner exception is indented four more spaces than the one enclosing it.
            AddExceptionToStringBuilder(sb, ex.InnerException, indent & "    ")
        End If
    End Sub

End Module
