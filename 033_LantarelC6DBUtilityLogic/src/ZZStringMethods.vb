' Supplies shared string helpers: null, empty or blank tests, truncation, extracting text between
' delimiters, stripping one surrounding quote pair, removing XML comments from text or a file, and
' flattening an exception chain. The methods keep no state; only the file variant reuses
' RemoveXmlComments, and the exception helper recurses on inner exceptions.
Imports System.Text
Imports System.IO

''' <summary>
''' The private constructor stops instantiation; all members are Shared.
''' </summary>
Class ZZStringMethods

    ' Private constructor so instantiation not required to access these methods
    Private Sub New()

    End Sub

#Region "Unit tests"

    ''' <summary>
    ''' Conditional on DEBUG, so calls vanish from other builds; the asserts show StripQuotes trims
    ''' at most one quote per end and ignores quotes behind whitespace.
    ''' </summary>
    <Diagnostics.Conditional("DEBUG")> Public Shared Sub RunUnitTests()

        ' Left$ and Right$ give an empty string for Nothing, so Nothing returns unchanged.
        Debug.Assert(StripQuotes(Nothing) Is Nothing, "ZZ-0102")
        Debug.Assert(StripQuotes("abc") = "abc", "ZZ-0103")
        Debug.Assert(StripQuotes("""abc""") = "abc", "ZZ-0104")
        Debug.Assert(StripQuotes("""abc") = "abc", "ZZ-0105")
        Debug.Assert(StripQuotes("abc""") = "abc", "ZZ-0106")
        Debug.Assert(StripQuotes("abc""def") = "abc""def", "ZZ-0107")
        Debug.Assert(StripQuotes(" ""abc"" ") = " ""abc"" ", "ZZ-0108")

    End Sub

#End Region


#Region "Check for empty strings"

    ' Check for empty strings
    ' Note that these functions are faster than VB.NET's Len() function.

    <DebuggerStepThrough()> _
    <Obsolete("Use String.IsNullOrEmpty instead")> _
    Public Shared Function IsStringNZ(s As String) As Boolean

        ' True for Nothing or empty; a string of spaces gives False.
        Return String.IsNullOrEmpty(s)

    End Function

    <DebuggerStepThrough()> _
    <Obsolete("Use String.IsNullOrEmpty instead")> _
    Public Shared Function IsStringNZ(o As [Object]) As Boolean

        ' An object such as DBNull.Value, whose ToString is empty, gives True.
        If o Is Nothing Then Return True

        Return String.IsNullOrEmpty(o.ToString)

    End Function

    <DebuggerStepThrough()> _
    Public Shared Function IsStringNZS(s As String) As Boolean

        ' Whitespace-only text trims to length 0, so it also gives True.
        Return String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0

    End Function

    <DebuggerStepThrough()> _
    Public Shared Function IsStringNZS(o As [Object]) As Boolean

        If o Is Nothing Then Return True

        Dim s As String = o.ToString

        Return String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0

    End Function

#End Region


#Region "String manipulation and truncation"

    <DebuggerStepThrough()> _
    Public Shared Function TruncateString(ByVal s As String, ByVal maxLength As Integer) As String

        ' maxLength must not be negative or Substring throws; ("abcdef", 4) gives "abcd".
        If s Is Nothing Then Return Nothing

        If s.Length > maxLength Then
            Return s.Substring(0, maxLength)
        Else
            Return s
        End If

    End Function

    <DebuggerStepThrough()> _
    Public Shared Function ExtractFirstFewCharsFromStringAndAddEllipsis(ByVal s As String, ByVal maxChars As Integer) As String

        ' ("abcdef", 3) gives "abc...", so results can run three characters past maxChars.
        If String.IsNullOrEmpty(s) OrElse s.Length <= maxChars Then Return s

        Return s.Substring(0, maxChars) & "..."

    End Function

    ''' <summary>
    ''' Returns the text between the first delimiter at or after startIndex and the next: ("a|bc|d",
    ''' "|"c) gives "bc"; with no closing delimiter the rest is returned, with none at all an empty
    ''' string.
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function ExtractEnclosedString(ByVal inputText As String, ByVal prefixAndSuffix As Char, _
                                           Optional ByVal startIndex As Integer = 0, _
                                           Optional ByVal caseSensitive As Boolean = True) As String

        Dim tempInputText = inputText

        If String.IsNullOrEmpty(inputText) Then Return ""

        ' Indexes come from an upper-cased copy but the substring is cut from inputText, so
        ' original casing is kept.
        If Not caseSensitive Then
            tempInputText = inputText.ToUpper
            prefixAndSuffix = Char.ToUpper(prefixAndSuffix)
        End If

        Dim prefixIndex As Integer = tempInputText.IndexOf(prefixAndSuffix, startIndex)
        If prefixIndex = -1 Then Return ""

        Dim actualStartIndex As Integer = prefixIndex + 1 ' +1 to start after the prefix
        Dim suffixIndex As Integer = tempInputText.IndexOf(prefixAndSuffix, actualStartIndex)

        If suffixIndex = -1 Then Return inputText.Substring(actualStartIndex)

        Return inputText.Substring(actualStartIndex, suffixIndex - actualStartIndex)

    End Function

    ''' <summary>
    ''' Distinct delimiters: ("f(x)", "("c, ")"c) gives "x".
    ''' </summary>
    <DebuggerStepThrough()> _
    Public Shared Function ExtractEnclosedString(ByVal inputText As String, ByVal prefix As Char, ByVal suffix As Char, _
                                           Optional ByVal startIndex As Integer = 0, _
                                           Optional ByVal caseSensitive As Boolean = True) As String

        Dim tempInputText = inputText

        If String.IsNullOrEmpty(inputText) Then Return ""

        If Not caseSensitive Then
            tempInputText = inputText.ToUpper
            prefix = Char.ToUpper(prefix)
            suffix = Char.ToUpper(suffix)
        End If

        Dim prefixIndex As Integer = tempInputText.IndexOf(prefix, startIndex)
        If prefixIndex = -1 Then Return ""

        Dim actualStartIndex As Integer = prefixIndex + 1 ' +1 to start after the single character prefix
        Dim suffixIndex As Integer = tempInputText.IndexOf(suffix, actualStartIndex)

        If suffixIndex = -1 Then Return inputText.Substring(actualStartIndex)

        Return inputText.Substring(actualStartIndex, suffixIndex - actualStartIndex)

    End Function

    ''' <summary>
    ''' An empty suffix falls back to the prefix, and nextIndexInString marks the end of the closing
    ''' delimiter for continued scanning: on "[a][b]" with "[" and "]" the first call returns "a"
    ''' and sets 3, and startIndex 3 then returns "b" and sets 6.
    ''' </summary>
    Public Shared Function ExtractEnclosedString(ByVal inputText As String, ByVal prefix As String, _
                                          Optional ByVal suffix As String = "", _
                                          Optional ByVal startIndex As Integer = 0, _
                                          Optional ByRef nextIndexInString As Integer = -1, _
                                          Optional ByVal caseSensitive As Boolean = True) As String

        Dim tempInputText = inputText
        ' Reset first so every early return leaves -1.
        nextIndexInString = -1

        If String.IsNullOrEmpty(inputText) OrElse String.IsNullOrEmpty(prefix) Then Return ""
        If String.IsNullOrEmpty(suffix) Then suffix = prefix

        If Not caseSensitive Then
            tempInputText = inputText.ToUpper
            prefix = prefix.ToUpper
            suffix = suffix.ToUpper
        End If

        Dim prefixIndex As Integer = tempInputText.IndexOf(prefix, startIndex)
        If prefixIndex = -1 Then Return ""

        Dim actualStartIndex As Integer = prefixIndex + prefix.Length ' Start after the multicharacter prefix
        Dim suffixIndex As Integer = tempInputText.IndexOf(suffix, actualStartIndex)

        If suffixIndex = -1 Then Return inputText.Substring(actualStartIndex)

        nextIndexInString = suffixIndex + suffix.Length ' Start after the suffix

        Return inputText.Substring(actualStartIndex, suffixIndex - actualStartIndex)

    End Function

#End Region


#Region "Strip single and double quotes from selected text"

    ''' <summary>
    ''' Removes at most one double quote from each end; a lone quote character becomes an empty
    ''' string.
    ''' </summary>
    Public Shared Function StripQuotes(strText As String) As String
        If Left$(strText, 1) = """" Then strText = Mid$(strText, 2)
        If Right$(strText, 1) = """" Then strText = Left$(strText, Len(strText) - 1)
        Return strText
    End Function

    Public Shared Function StripSingleQuotes(strText As String) As String
        If Left$(strText, 1) = "'" Then strText = Mid$(strText, 2)
        If Right$(strText, 1) = "'" Then strText = Left$(strText, Len(strText) - 1)
        Return strText
    End Function

#End Region


#Region "Xml file processing"

    ' Remove commented sections from xml files
    Public Shared Function RemoveXmlComments(xmlText As String) As String
        ' An unclosed comment is left in place and ends the loop. For "a<!--x-->b" the comment
        ' spans 1 to 9 after adding 3, so Remove(1, 8) leaves "ab"; xmlText must not be Nothing.
        Dim commentStart As Integer = xmlText.IndexOf("<!--")

        If (commentStart >= 0) Then

            Do While (commentStart >= 0)
                Dim commentEnd As Integer = xmlText.IndexOf("-->", commentStart)
                If commentEnd < 0 Then Exit Do
                commentEnd += "-->".Length

                ' if there's an extra cr/lf after the comment, remove that too, because it's a " " character
                ' and will cause an xml parse error
                If commentEnd + vbCrLf.Length <= xmlText.Length AndAlso xmlText.Substring(commentEnd, vbCrLf.Length).StartsWith(vbCrLf) Then
                    commentEnd += vbCrLf.Length
                End If

                xmlText = xmlText.Remove(commentStart, commentEnd - commentStart)

                ' Searching from commentStart works because the removal shifts later text back to
                ' that position.
                commentStart = xmlText.IndexOf("<!--", commentStart)
            Loop
        End If

        Return xmlText

    End Function

    ' Remove commented sections from the file
    Public Shared Sub RemoveXmlCommentsFromFile(filename As String)

        ' The file is rewritten even when it held no comments.
        Dim xmlText As String = IO.File.ReadAllText(filename)
        xmlText = RemoveXmlComments(xmlText)
        IO.File.WriteAllText(filename, xmlText)

    End Sub

#End Region

    ''' <summary>
    ''' Each message goes on its own line, inner exceptions four spaces deeper per level: A wrapping
    ''' B gives A, then B indented four spaces; a null ex appends nothing.
    ''' </summary>
    Public Shared Sub AddExceptionToStringBuilder(sb As StringBuilder, ex As Exception, Optional ByVal indent As String = "")

        If ex Is Nothing Then Exit Sub

        sb.Append(indent)
        sb.AppendLine(ex.Message)

        If ex.InnerException IsNot Nothing Then AddExceptionToStringBuilder(sb, ex.InnerException, indent & "    ")

    End Sub

End Class
