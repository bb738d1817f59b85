Namespace Lantarel.Common.General
Public Class StringRoutines

    <DebuggerStepThrough()> _
    Public Shared Function IsStringNZ(ByVal s As String) As Boolean

        ' True for Nothing or a zero-length string. A string of spaces counts as content.
        Return (String.IsNullOrEmpty(s))

    End Function

    <DebuggerStepThrough()> _
    Public Shared Function IsStringNZ(ByVal o As Object) As Boolean

        If o Is Nothing Then Return True

        ' Anything that is not Nothing goes through ToString, so DBNull.Value, whose ToString is
        ' empty, counts as empty.
        Return String.IsNullOrEmpty(o.ToString())

    End Function

    <DebuggerStepThrough()> _
    Public Shared Function IsStringNZS(ByVal s As String) As Boolean

        ' Unlike IsStringNZ, a whitespace-only string also counts as empty here.
        Return (String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0)

    End Function

    <DebuggerStepThrough()> _
    Public Shared Function IsStringNZS(ByVal o As Object) As Boolean

        If o Is Nothing Then Return True

        Dim s As String = o.ToString

        Return (String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0)

    End Function
	''' <summary>
	''' Removed extra characters from the end of an input string.
	''' </summary>
	''' <param name="text">Input string.</param>
	''' <param name="maxLength">The maximum length of the string to be returned.</param>
	''' <returns>String with up to 'maxLength' characters (less if the string was shorter).</returns>
    <DebuggerStepThrough()> _
    Public Shared Function TruncateString(ByVal text As String, ByVal maxLength As Integer) As String

        If text Is Nothing Then

            Return Nothing

        ElseIf text.Length > maxLength Then

            ' maxLength must be zero or more. A negative value reaches Substring and throws
            ' ArgumentOutOfRangeException.
            Return text.Substring(0, maxLength)

        Else

            Return text

        End If

    End Function

    ''' <summary>
    ''' Extract a string enclosed between 2 chars: a prefix and a suffix.
    ''' Both are the same char.
    ''' </summary>
    ''' <param name="inputText">The string from which to extract the part of it.</param>
    ''' <param name="prefixAndSuffix">A char that will block the extraction.</param>
    ''' <param name="startIndex">The start position in the string where to start the search.</param>
    ''' <param name="caseSensitive">Whether or not to perform the search with case sensitivity.
    ''' By default it is case-sensitive.</param>
    ''' <returns>The extracted string. It will be the empty string if prefix is not found.</returns>
    ''' <remarks>If suffix is not found, the extraction ends as input end. In the case where 
    ''' the 2 char are the same and only 2 are present, the end of string could be returned (suffix extent)
    ''' in the same call as the start of the string (prefix extent). In this case you should use the String
    ''' version and use the nextIndexInString parameter set to a non -1 value</remarks>
    <DebuggerStepThrough()> _
    Public Shared Function ExtractEnclosedString(ByVal inputText As String _
    , ByVal prefixAndSuffix As Char _
    , Optional ByVal startIndex As Integer = 0 _
    , Optional ByVal caseSensitive As Boolean = True _
    ) As String

        ' Null input string?
        If StringRoutines.IsStringNZ(inputText) Then Return ""

        ' pattern is only searched, and the result is always cut from inputText, so a
        ' case-insensitive search still returns the original casing. ToUpper maps character by
        ' character, which keeps indexes in both strings aligned.
        Dim pattern As String = inputText

        If caseSensitive = False Then
            pattern = inputText.ToUpper
            prefixAndSuffix = Char.ToUpper(prefixAndSuffix)
        End If

        ' First prefix.
        Dim p As Integer = pattern.IndexOf(prefixAndSuffix, startIndex)
        ' Not found?
        If p = -1 Then Return ""

        ' Example: "a'bc'd" with "'" gives p = 1, q = 2, r = 4 and returns "bc".
        Dim q As Integer = p + 1    ' Right after prefix.
        ' Find suffix.
        Dim r As Integer = pattern.IndexOf(prefixAndSuffix, q)
        ' No suffix? Then read to the end.
        If r = -1 Then
            Return inputText.Substring(q)

        Else
            Return inputText.Substring(q, r - q)
        End If

    End Function

    ''' <summary>
    ''' Extract a string enclosed between 2 chars: a prefix and a suffix.
    ''' Prefix and suffix are distinct.
    ''' </summary>
    ''' <param name="inputText">The string from which to extract the part of it.</param>
    ''' <param name="prefix">A char that will start the extraction.</param>
    ''' <param name="suffix">A char that will block the extraction.</param>
    ''' <param name="startIndex">The start position in the string where to start the search.</param>
    ''' <param name="caseSensitive">Whether or not to perform the search with case sensitivity.
    ''' By default it is case-sensitive.</param>
    ''' <returns>The extracted string. It will be the empty string if prefix is not found.</returns>
    ''' <remarks>If suffix is not found, the extraction ends as input end.</remarks>
    <DebuggerStepThrough()> _
    Public Shared Function ExtractEnclosedString(ByVal inputText As String _
    , ByVal prefix As Char _
    , ByVal suffix As Char _
    , Optional ByVal startIndex As Integer = 0 _
    , Optional ByVal caseSensitive As Boolean = True _
    ) As String

        ' Null input string?
        If StringRoutines.IsStringNZ(inputText) Then Return ""

        Dim pattern As String = inputText

        If caseSensitive = False Then
            pattern = inputText.ToUpper
            prefix = Char.ToUpper(prefix)
            suffix = Char.ToUpper(suffix)
        End If

        ' First prefix.
        Dim p As Integer = pattern.IndexOf(prefix, startIndex)
        ' Not found?
        If p = -1 Then Return ""

        ' The suffix search starts after the prefix, so a suffix lying before it is ignored.
        ' Example: "f)(ab)c" gives p = 2, q = 3, r = 5 and returns "ab".
        Dim q As Integer = p + 1    ' Right after prefix.
        ' Find suffix.
        Dim r As Integer = pattern.IndexOf(suffix, q)
        ' No suffix? Then read to the end.
        If r = -1 Then
            Return inputText.Substring(q)

        Else
            Return inputText.Substring(q, r - q)
        End If

    End Function

    ''' <summary>
    ''' Extract a string enclosed between a prefix string and a suffix string.
    ''' </summary>
    ''' <param name="inputText">The string from which to extract the part of it.</param>
    ''' <param name="prefix">A string sequence that will start the extraction.</param>
    ''' <param name="suffix">A string sequence that will block the extraction.
    ''' If empty, the prefix is used as suffix.</param>
    ''' <param name="startIndex">The start position in the string where to start the search.</param>
    ''' <param name="nextIndexInString">Index in inputText where the search on suffix ended.
    ''' You can call again the routine with this index as start index to get another string
    ''' enclosed by 'prefix' and 'suffix'.</param>
    ''' <param name="caseSensitive">Whether or not to perform the search with case sensitivity.
    ''' By default it is case-sensitive.</param>
    ''' <returns>The extracted string. It will be the empty string if prefix is not found.</returns>
    ''' <remarks>If suffix is not found the whole string from the end of the prefix to the end is returned.
    ''' In this case nextIndexInString is set to an invalid value (-1), which is returned also if the string 
    ''' or the prefix is invalid or if the prefix is not found.</remarks>
    Public Shared Function ExtractEnclosedString(ByVal inputText As String _
    , ByVal prefix As String _
    , Optional ByVal suffix As String = "" _
    , Optional ByVal startIndex As Integer = 0 _
    , Optional ByRef nextIndexInString As Integer = -1 _
    , Optional ByVal caseSensitive As Boolean = True _
    ) As String

        ' Reset the next index.
        nextIndexInString = -1

        ' Null input string? Invalid prefix?
        If StringRoutines.IsStringNZ(inputText) _
        OrElse StringRoutines.IsStringNZ(prefix) Then Return ""

        ' Null suffix?
        If StringRoutines.IsStringNZ(suffix) Then suffix = prefix

        Dim pattern As String = inputText

        If caseSensitive = False Then
            pattern = inputText.ToUpper
            prefix = prefix.ToUpper
            suffix = suffix.ToUpper
        End If

        ' First prefix.
        Dim p As Integer = pattern.IndexOf(prefix, startIndex)
        ' Not found?
        If p = -1 Then Return ""

        ' Example: "x[[ab]]y" with "[[" and "]]" gives p = 1, q = 3, r = 5. It returns "ab" and
        ' sets nextIndexInString to 7.
        Dim q As Integer = p + prefix.Length    ' Right after prefix.
        ' Find suffix.
        Dim r As Integer = pattern.IndexOf(suffix, q)
        ' No suffix? Then read to the end.
        If r = -1 Then
            ' nextIndexInString stays -1 here, which tells a looping caller that no closed pair is
            ' left.
            Return inputText.Substring(q)

        Else

            ' Pointing past the suffix means a following call does not take the closing delimiter
            ' for a new opening one when prefix and suffix are equal.
            nextIndexInString = r + suffix.Length

            Return inputText.Substring(q, r - q)
        End If

    End Function
	''' <summary>
	''' Takes in some text and looks for XML coding comments matching <b>&lt;!--</b> and <b>--></b>. If found, then we remove those XML comments and everything between them.
	''' </summary>
	''' <param name="xmlText">The XML String to be processed.</param>
	''' <returns>Returns processed XML with no XML-coding comments</returns>
	Public Shared Function RemoveXmlComments(ByVal xmlText As String) As String
		Dim commentStartPoint As Integer

		' xmlText must not be Nothing, or IndexOf on it throws.
		commentStartPoint = xmlText.IndexOf("<!--")
		'A comment starting at point 0 is removed like any other.
		'	If we do not find any comments (indexOf("<!--")=-1) then we are done. Just return the string.
		If commentStartPoint < 0 Then Return xmlText

		' commentStartPoint is also the resume point. Text after a removed comment shifts left
		' onto it, so the next search starts there rather than at the beginning.
		While commentStartPoint >= 0

			'Move the comment end point to the end of the comment terminator too.
			Dim commentEndPoint As Integer = xmlText.IndexOf("-->", commentStartPoint)
			If commentEndPoint < 0 Then Exit While
			commentEndPoint += 3

			'	Compensate for any next new line characters. If we add comments, then we don't remove the newline
			'	character as it is all we add to seperate the comment. And remember, we don't want to remove the
			'	comment terminator beyond where we added it. If we add "<!--comment-->\r\n" then if we remove the comment
			'	then one newline character is removed everytime we delete this xml comment and the next "-->"
			'	code fails.

			Dim newLineChars As String = xmlText.Substring(commentEndPoint, Math.Min(vbCrLf.Length, xmlText.Length - commentEndPoint))
			' The Math.Min above keeps the Substring inside the string when the comment ends less
			' than two characters from the end. Only a full CR LF pair is removed along with the
			' comment.
			If newLineChars.StartsWith(vbCrLf) Then
				commentEndPoint += vbCrLf.Length
			End If

			'Remove the comment
			xmlText = xmlText.Remove(commentStartPoint, commentEndPoint - commentStartPoint)

			' Next sequence of comments, or no more exists in the string?
			commentStartPoint = xmlText.IndexOf("<!--", commentStartPoint)
		End While

		Return xmlText
	End Function

	''' <summary>
	''' Removes the xml-code side comments of an input file.
	''' </summary>
	''' <param name="filename">The input XML File to test.</param>
	Public Shared Sub RemoveXmlCommentsFromFile(ByVal filename As String)

		' The whole file is read into memory. ReadAllText picks the encoding from a byte-order
		' mark if one is present.
		Dim xmlText As String = System.IO.File.ReadAllText(filename)

		xmlText = RemoveXmlComments(xmlText)

		' The file is overwritten in place as UTF-8 without a byte-order mark, whatever encoding
		' it was read in. Nothing is written if reading or processing throws.
		System.IO.File.WriteAllText(filename, xmlText)
	End Sub


End Class
End Namespace
