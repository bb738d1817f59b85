Imports System.Text

''' <summary>
''' Holds shared string helpers only, and the private constructor blocks instances.
''' </summary>
Friend Class ZZStringMethods

#Region " Constructors "

    Private Sub New()

    End Sub

    Shared Sub New()

    End Sub

#End Region

#Region " RunUnitTests "

    ''' <summary>
    ''' Calls are dropped from release builds. The asserts fix the rule that StripQuotes looks only
    ''' at the very first and last character.
    ''' </summary>
    <Diagnostics.Conditional("DEBUG")>
    Public Shared Sub RunUnitTests()
        Diagnostics.Debug.Assert(StripQuotes(Nothing) Is Nothing, "ZZ-0102")
        Diagnostics.Debug.Assert(StripQuotes("abc") = "abc", "ZZ-0103")
        Diagnostics.Debug.Assert(StripQuotes("""abc""") = "abc", "ZZ-0104")
        Diagnostics.Debug.Assert(StripQuotes("""abc") = "abc", "ZZ-0105")
        Diagnostics.Debug.Assert(StripQuotes("abc""") = "abc", "ZZ-0106")
        Diagnostics.Debug.Assert(StripQuotes("abc""def") = "abc""def", "ZZ-0107")
        Diagnostics.Debug.Assert(StripQuotes(" ""abc"" ") = " ""abc"" ", "ZZ-0108")
    End Sub

#End Region

#Region " General String Methods "

    <Diagnostics.DebuggerStepThrough()>
    <Obsolete("Use String.IsNullOrEmpty instead")>
    Public Shared Function IsStringNZ(ByVal s As String) As Boolean
        Return String.IsNullOrEmpty(s)
    End Function

    <Diagnostics.DebuggerStepThrough()>
    <Obsolete("Use String.IsNullOrEmpty instead")>
    Public Shared Function IsStringNZ(ByVal o As Object) As Boolean

        If o Is Nothing Then
            Return True
        End If
        ' DBNull.Value.ToString returns "", so DBNull also counts as empty.
        Dim s As String = o.ToString
        Return String.IsNullOrEmpty(s)

    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsStringNZS(ByVal s As String) As Boolean
        ' Text made only of whitespace counts as empty as well.
        Return String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0
    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function IsStringNZS(ByVal o As Object) As Boolean

        If o Is Nothing Then
            Return True
        End If

        Dim s As String = o.ToString
        Return String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0

    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function TruncateString(ByVal s As String, ByVal maxLength As Integer) As String

        ' Use this method for making sure something will fit in into a certain number of characters in a database.
        ' If 's' is too long, it will be truncated to 'maxLength' number of characters.

        If s Is Nothing Then Return Nothing

        ' maxLength must be zero or more; a negative value makes Substring throw.
        If s.Length > maxLength Then
            Return s.Substring(0, maxLength)
        Else
            Return s
        End If

    End Function

    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function ExtractFirstFewCharsFromStringAndAddEllipsis(ByVal s As String, ByVal maxChars As Integer) As String
        ' Use this method to only get the few first chars of a string, and then add an ellipsis (...) at the end.
        If String.IsNullOrEmpty(s) Then Return s
        ' The result can be up to maxChars + 3 characters long, so "abcdefgh" with 5 gives
        ' "abcde...".
        If s.Length > maxChars Then
            Return s.Substring(0, maxChars) & "..."
        Else
            Return s
        End If
    End Function

#End Region

#Region " ExtractEnclosedString "

    ''' <summary>
    ''' Uses the same char at both ends, so "a|12|b" with "|"c gives "12". Returns "" for null or
    ''' empty text or when the char is absent. With only one occurrence it returns the rest of the
    ''' text after it.
    ''' </summary>
    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function ExtractEnclosedString(
                                            ByVal inputText As String,
                                            ByVal prefixAndSuffix As Char,
                                            Optional ByVal startIndex As Integer = 0,
                                            Optional ByVal caseSensitive As Boolean = True
                                            ) As String
        '*'*'*'*'*'*'*'*'*'
        '* Input Params *'
        '*'*'*'*'*'*'*'*'*'
        ' inputText:                   The string that contains what this function is searching for. For example, in "abc[123]abc",
        '                               the prefix/suffix would be contained in the middle of this string.
        ' prefixAndSuffix:             A char that should be the start and end of the string to find. In the example above,
        '                               this would be the "["c or "]"c char.
        ' startIndex:                   Optional. Tells the function where to start looking in 'inputText'.
        ' caseSensitive:               Optional. Tells the function if we should be case-sensitive or not.
        '*****************************************************************************************************************
        ExtractEnclosedString = inputText
        If String.IsNullOrEmpty(inputText) Then Return ""
        ' The search runs on an upper-cased copy, but the result is cut from inputText, so it
        ' keeps its original case.
        If Not caseSensitive Then
            ExtractEnclosedString = inputText.ToUpper
            prefixAndSuffix = Char.ToUpper(prefixAndSuffix)
        End If
        ' A startIndex past the end of the text makes IndexOf throw.
        Dim nPosOfPrefix As Integer = ExtractEnclosedString.IndexOf(prefixAndSuffix, startIndex)
        If nPosOfPrefix = -1 Then Return ""
        Dim nPosOfStuffToGrab As Integer = nPosOfPrefix + 1
        Dim nPosOfSuffix As Integer = ExtractEnclosedString.IndexOf(prefixAndSuffix, nPosOfStuffToGrab)
        If nPosOfSuffix = -1 Then  ' Didn't find suffix. Just grab what's there after the prefix.
            Return inputText.Substring(nPosOfStuffToGrab)
        Else
            Return inputText.Substring(nPosOfStuffToGrab, nPosOfSuffix - nPosOfStuffToGrab)
        End If

    End Function

    ''' <summary>
    ''' Returns "" when the prefix is absent and everything after the prefix when the suffix is
    ''' absent.
    ''' </summary>
    <Diagnostics.DebuggerStepThrough()>
    Public Shared Function ExtractEnclosedString(
                                            ByVal inputText As String,
                                            ByVal prefix As Char,
                                            ByVal suffix As Char,
                                            Optional ByVal startIndex As Integer = 0,
                                            Optional ByVal caseSensitive As Boolean = True
                                            ) As String
        '*'*'*'*'*'*'*'*'*'
        '* Input Params *'
        '*'*'*'*'*'*'*'*'*'
        ' inputText:                   The string that contains what this function is searching for. For example, in "abc[123]abc",
        '                               the prefix/suffix would be contained in the middle of this string.
        ' prefix:                      A char that should be the start of the string to find. In the example above, this
        '                               would be the "["c char.
        ' suffix:                      A char that should be the end of the string to find. In the example above, this
        '                               would be the "]"c char.
        ' startIndex:                   Optional. Tells the function where to start looking in 'inputText'.
        ' caseSensitive:               Optional. Tells the function if we should be case-sensitive or not.
        '*****************************************************************************************************************
        ExtractEnclosedString = inputText
        If String.IsNullOrEmpty(inputText) Then Return ""
        If Not caseSensitive Then
            ExtractEnclosedString = inputText.ToUpper
            prefix = Char.ToUpper(prefix)
            suffix = Char.ToUpper(suffix)
        End If
        Dim nPosOfPrefix As Integer = ExtractEnclosedString.IndexOf(prefix, startIndex)
        If nPosOfPrefix = -1 Then Return ""
        Dim nPosOfStuffToGrab As Integer = nPosOfPrefix + 1
        Dim nPosOfSuffix As Integer = ExtractEnclosedString.IndexOf(suffix, nPosOfStuffToGrab)
        If nPosOfSuffix = -1 Then  ' Didn't find suffix. Just grab what's there after the prefix.
            Return inputText.Substring(nPosOfStuffToGrab)
        Else
            Return inputText.Substring(nPosOfStuffToGrab, nPosOfSuffix - nPosOfStuffToGrab)
        End If

    End Function

    ''' <summary>
    ''' An empty suffix means the prefix also closes the text. In a loop, "{a}{b}" with "{" and "}"
    ''' gives "a" and nextIndexInString 3, then "b" and 6.
    ''' </summary>
    Public Shared Function ExtractEnclosedString(
                                            ByVal inputText As String,
                                            ByVal prefix As String,
                                            Optional ByVal suffix As String = "",
                                            Optional ByVal startIndex As Integer = 0,
                                            Optional ByRef nextIndexInString As Integer = -1,
                                            Optional ByVal caseSensitive As Boolean = True
                                            ) As String
        '*'*'*'*'*'*'*'*'*'
        '* Input Params *'
        '*'*'*'*'*'*'*'*'*'
        ' inputText:                   The string that contains what this function is searching for. For example, in "{currentText}" or
        '                               "*831*edit blah blah blah*", the prefix/suffix would be contained in the middle of this string.
        ' prefix:                      A string that should be the start of the string to find. In the example above, this
        '                               would be "{" or "*831*".
        ' suffix:                      A string that should be the end of the string to find. In the example above, this
        '                               would be "*", or nothing if only the prefix should be specified (like in the second example).
        ' startIndex:                   Optional. Tells the function where to start looking in 'inputText'.
        ' caseSensitive:               Optional. Tells the function if we should be case-sensitive or not.
        '*****************************************************************************************************************
        '*'*'*'*'*'*'*'*'*'*'
        '* Output Params *'
        '*'*'*'*'*'*'*'*'*'*'
        ' nextIndexInString:          Optional. Tells the index in 'inputText' it starts searching at the next time ExtractEnclosedString is called for this same string. Pass this value in to the
        '                               startIndex parameter if calling this function in a loop.
        '*****************************************************************************************************************
        ExtractEnclosedString = inputText
        ' Stays -1 unless a suffix is found, even when text after a lone prefix is returned.
        nextIndexInString = -1
        If String.IsNullOrEmpty(inputText) OrElse String.IsNullOrEmpty(prefix) Then Return ""
        If String.IsNullOrEmpty(suffix) Then suffix = prefix
        If Not caseSensitive Then
            ExtractEnclosedString = inputText.ToUpper
            prefix = prefix.ToUpper
            suffix = suffix.ToUpper
        End If
        ' IndexOf with a string argument compares using the current culture, unlike the Char
        ' overloads above.
        Dim nPosOfPrefix As Integer = ExtractEnclosedString.IndexOf(prefix, startIndex)
        If nPosOfPrefix = -1 Then Return ""
        Dim nPosOfStuffToGrab As Integer = nPosOfPrefix + prefix.Length
        Dim nPosOfSuffix As Integer = ExtractEnclosedString.IndexOf(suffix, nPosOfStuffToGrab)
        If nPosOfSuffix = -1 Then  ' Didn't find suffix. Just grab what's there after the prefix.
            Return inputText.Substring(nPosOfStuffToGrab)
        Else
            nextIndexInString = nPosOfSuffix + suffix.Length
            Return inputText.Substring(nPosOfStuffToGrab, nPosOfSuffix - nPosOfStuffToGrab)
        End If

    End Function

#End Region

#Region " Strip Quotes "

    ''' <summary>
    ''' Removes at most one quote from each end, each end on its own, so """"abc"""" becomes
    ''' """abc""". Nothing comes back as Nothing because Left and Right treat it as "". A lone quote
    ''' becomes "". Whitespace outside a quote stops it from being stripped.
    ''' </summary>
    Public Shared Function StripQuotes(ByVal strText As String) As String
        If Left(strText, 1) = """" Then strText = Mid(strText, 2)
        If Right(strText, 1) = """" Then strText = Left(strText, Len(strText) - 1)
        Return strText
    End Function

    ''' <summary>
    ''' Follows the same rules as StripQuotes, but for single quotes.
    ''' </summary>
    Public Shared Function StripSingleQuotes(ByVal strText As String) As String
        If Left(strText, 1) = "'" Then strText = Mid(strText, 2)
        If Right(strText, 1) = "'" Then strText = Left(strText, Len(strText) - 1)
        Return strText
    End Function

#End Region

#Region " RemoveXmlComments "

    ''' <summary>
    ''' Removes commented XML data, including the trailing newline (when found).
    ''' This methods will remove several comments, each which starts with: "<!--",
    ''' and ends with "-->".  Each comment will go up until the next found "-->".
    ''' </summary>
    ''' <param name="xmlText">XML text to parse.</param>
    ''' <returns>String containing only non-commented XML text.</returns>
    Public Shared Function RemoveXmlComments(ByVal xmlText As String) As String

        ' Should only need to do this once if string doesn't contain comment.
        Dim index As Integer = xmlText.IndexOf("<!--")

        ' Return original value if a comment doesn't exist.
        If Not index >= 0 Then Return xmlText

        ' Otherwise, keep it removing until there are no more comments.
        While index >= 0

            ' Find comment closing character "-->".
            Dim closeIndex = xmlText.IndexOf("-->", index)
            If closeIndex < 0 Then Exit While
            Dim endIndex = closeIndex + 3

            ' Determine whether a new line character exists after the comment.
            Dim newLineCharsExist = xmlText.Substring(endIndex).StartsWith(vbCrLf)

            ' When new line characters exist...
            If newLineCharsExist Then

                ' Set index to after the new line characters.
                endIndex = endIndex + vbCrLf.Length

            End If

            ' Remove XML comment text, including trailing new line characters.
            xmlText = xmlText.Remove(index, endIndex - index)

            ' Find the next comment, with a start point of the last comment close.
            index = xmlText.IndexOf("<!--", index)

        End While

        ' Return string with comment data removed.
        Return xmlText

    End Function

    ''' <summary>
    ''' Removes commented XML data, including the trailing newline (when found).
    ''' This methods will remove several comments, each which starts with: "<!--",
    ''' and ends with "-->".  Each comment will go up until the next found "-->".
    ''' </summary>
    ''' <param name="filename">XML filename to parse.</param>
    ''' <remarks>Should be used only when this text has to be removed, since this method may add overhead.</remarks>
    Public Shared Sub RemoveXmlCommentsFromFile(ByVal filename As String)

        ' Read in entire XML file.
        Dim xmlText As String = IO.File.ReadAllText(filename)

        ' Remove XML comments from XML text.
        xmlText = RemoveXmlComments(xmlText)

        ' Write out XML file without comments.
        IO.File.WriteAllText(filename, xmlText)

    End Sub

#End Region

#Region " AddExceptionToStringBuilder "

    ''' <summary>
    ''' Appends the message of ex and of each inner exception, one per line, with four more spaces
    ''' of indent per level. Stack traces are not included. sb must not be Nothing unless ex is.
    ''' </summary>
    Public Shared Sub AddExceptionToStringBuilder(ByVal sb As StringBuilder, ByVal ex As Exception, Optional ByVal indent As String = "")
        If ex Is Nothing Then Return
        sb.Append(indent)
        sb.AppendLine(ex.Message)
        If ex.InnerException IsNot Nothing Then
            ' For an AggregateException only the first inner exception is followed.
            AddExceptionToStringBuilder(sb, ex.InnerException, indent & "    ")
        End If
    End Sub

#End Region

End Class
