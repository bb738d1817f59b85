Option Explicit On
Option Strict On
Imports System.IO
Imports System.Text

''' <summary>
''' Shared helpers only. The private constructor stops instances from being created.
''' </summary>
Public Class ZZStringMethods

  Private Sub New()
    'prevents accidental instantiation of object
  End Sub

  ''' <summary>
  ''' Runs only in DEBUG builds, because calls are dropped elsewhere. The cases show each end loses
  ''' at most one quote, inner quotes stay, and a quote behind a space is not stripped.
  ''' </summary>
  <System.Diagnostics.Conditional("DEBUG")> _
  Public Shared Sub RunUnitTests()
    Debug.Assert(ZZStringMethods.StripQuotes(Nothing) Is Nothing, "ZZ-0102")
    Debug.Assert(ZZStringMethods.StripQuotes("abc") = "abc", "ZZ-0103")
    Debug.Assert(ZZStringMethods.StripQuotes("""abc""") = "abc", "ZZ-0104")
    Debug.Assert(ZZStringMethods.StripQuotes("""abc") = "abc", "ZZ-0105")
    Debug.Assert(ZZStringMethods.StripQuotes("abc""") = "abc", "ZZ-0106")
    Debug.Assert(ZZStringMethods.StripQuotes("abc""def") = "abc""def", "ZZ-0107")
    Debug.Assert(ZZStringMethods.StripQuotes(" ""abc"" ") = " ""abc"" ", "ZZ-0108")
  End Sub

  <System.Diagnostics.DebuggerStepThrough()> _
  <Obsolete("Use String.IsNullOrEmpty instead")> _
  Public Shared Function IsStringNZ(ByVal s As String) As Boolean
    Return String.IsNullOrEmpty(s)
  End Function

  <System.Diagnostics.DebuggerStepThrough()> _
  <Obsolete("Use String.IsNullOrEmpty instead")> _
  Public Shared Function IsStringNZ(ByVal o As Object) As Boolean
    If o Is Nothing Then
      Return True
    Else
      Return String.IsNullOrEmpty(o.ToString)
    End If
  End Function

  ''' <summary>
  ''' Trim also removes tabs and line breaks, so a string of those counts as blank too.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Shared Function IsStringNZS(ByVal s As String) As Boolean
    'NZS = 'Not or all Zero (Null or 0)
    'accepts nothing; returns true if string is entirely made up of spaces
    Return (String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0)
  End Function

  ''' <summary>
  ''' Uses ToString, so a numeric 0 gives "0" and is not blank.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Shared Function IsStringNZS(ByVal o As Object) As Boolean
    'NZS = 'Not or all Zero (Null or 0)
    'accepts nothing; returns true if string is entirely made up of spaces
    If o Is Nothing Then
      Return True
    Else
      Dim s As String = o.ToString
      Return (String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0)
    End If
  End Function

  ''' <summary>
  ''' If s is longer than maxLength, maxLength must be 0 or more or Substring throws. ("abcdef", 3)
  ''' gives "abc".
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Shared Function TruncateString(ByVal s As String, ByVal maxLength As Integer) As String
    If s Is Nothing Then
      Return Nothing
    ElseIf s.Length > maxLength Then
      Return s.Substring(0, maxLength)
    Else
      Return s
    End If
  End Function

  ''' <summary>
  ''' The result can be maxChars + 3 long. ("abcdef", 3) gives "abc...". Nothing and "" are returned
  ''' as they are.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Shared Function ExtractFirstFewCharsFromStringAndAddEllipsis(ByVal s As String, ByVal maxChars As Integer) As String
    'mostly used in situations where you want to truncate a string with the aim of fitting it in a drop down list
    If (String.IsNullOrEmpty(s)) Then
      Return s
    ElseIf (s.Length <= maxChars) Then
      Return s
    Else
      Return s.Substring(0, maxChars) & "..."
    End If
  End Function

  ''' <summary>
  ''' One character marks both ends. ("a|bc|d", "|"c) gives "bc", and with no closing mark the rest
  ''' is returned: ("a|bc", "|"c) gives "bc". Matching uses an uppercased copy, but the text is cut
  ''' from inputText, so its case is kept. startIndex must lie within 0 to inputText.Length.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Shared Function ExtractEnclosedString(ByVal inputText As String, ByVal prefixAndSuffix As Char, Optional ByVal startIndex As Integer = 0, Optional ByVal caseSensitive As Boolean = True) As String
    Dim strWorking As String = inputText
    If String.IsNullOrEmpty(inputText) Then
      Return ""
    End If

    If Not caseSensitive Then
      strWorking = inputText.ToUpper
      prefixAndSuffix = Char.ToUpper(prefixAndSuffix)
    End If

    Dim prefixIndex As Integer = strWorking.IndexOf(prefixAndSuffix, startIndex)
    If prefixIndex = -1 Then
      Return "" 'prefix not found
    End If

    Dim suffixSearchStartIndex As Integer = prefixIndex + 1
    Dim suffixIndex As Integer = strWorking.IndexOf(prefixAndSuffix, suffixSearchStartIndex)

    If suffixIndex = -1 Then
      Return inputText.Substring(suffixSearchStartIndex)
    End If

    Return inputText.Substring(suffixSearchStartIndex, suffixIndex - suffixSearchStartIndex)

  End Function

  ''' <summary>
  ''' Same rules as the one-character overload. ("f(x)y", "("c, ")"c) gives "x".
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Public Shared Function ExtractEnclosedString(ByVal inputText As String, ByVal prefix As Char, ByVal suffix As Char, Optional ByVal startIndex As Integer = 0, Optional ByVal caseSensitive As Boolean = True) As String
    Dim strWorking As String = inputText
    If String.IsNullOrEmpty(inputText) Then
      Return ""
    End If

    If Not caseSensitive Then
      strWorking = inputText.ToUpper
      prefix = Char.ToUpper(prefix)
      suffix = Char.ToUpper(suffix)
    End If

    Dim prefixIndex As Integer = strWorking.IndexOf(prefix, startIndex)
    If prefixIndex = -1 Then
      Return "" 'prefix not found
    End If

    Dim suffixSearchStartIndex As Integer = prefixIndex + 1
    Dim suffixIndex As Integer = strWorking.IndexOf(suffix, suffixSearchStartIndex)

    If suffixIndex = -1 Then
      Return inputText.Substring(suffixSearchStartIndex)
    End If

    Return inputText.Substring(suffixSearchStartIndex, suffixIndex - suffixSearchStartIndex)

  End Function

  ''' <summary>
  ''' Example: ("&lt;a&gt;1&lt;/a&gt;&lt;a&gt;2&lt;/a&gt;", "&lt;a&gt;", "&lt;/a&gt;") gives "1"
  ''' with nextIndexInString = 8, and calling again with startIndex 8 gives "2". An empty suffix
  ''' means the prefix closes the token too.
  ''' </summary>
  Public Shared Function ExtractEnclosedString(ByVal inputText As String, ByVal prefix As String, Optional ByVal suffix As String = "", Optional ByVal startIndex As Integer = 0, Optional ByRef nextIndexInString As Integer = -1, Optional ByVal caseSensitive As Boolean = True) As String
    'This function returns a substring - the one that is sandwiched between the prefix and suffix provided as
    'method parameters.
    'nextIndexInString is meant to be fed back as the startIndex of future calls; use e.g. to extract mulitple tokens within a single pass of a document.
    Dim strWorking As String = inputText
    ' Reset first so that every early return leaves -1, which ends a caller's loop.
    nextIndexInString = -1

    If String.IsNullOrEmpty(inputText) OrElse String.IsNullOrEmpty(prefix) Then
      Return ""
    End If

    If String.IsNullOrEmpty(suffix) Then
      suffix = prefix
    End If


    If Not caseSensitive Then
      strWorking = inputText.ToUpper
      prefix = prefix.ToUpper
      suffix = suffix.ToUpper
    End If

    Dim prefixIndex As Integer = strWorking.IndexOf(prefix, startIndex)
    If prefixIndex = -1 Then
      Return "" 'prefix not found
    End If

    Dim suffixSearchStartIndex As Integer = prefixIndex + prefix.Length
    Dim suffixIndex As Integer = strWorking.IndexOf(suffix, suffixSearchStartIndex)

    ' nextIndexInString stays -1 here, even though text is returned.
    If suffixIndex = -1 Then
      'suffix not found - return the rest of the string (???)
      Return inputText.Substring(suffixSearchStartIndex)
    Else
      'Setup a variable with the index in the string just after the parse just completed
      nextIndexInString = suffixIndex + suffix.Length
      Return inputText.Substring(suffixSearchStartIndex, suffixIndex - suffixSearchStartIndex)
    End If

  End Function

  ''' <summary>
  ''' The runtime's Left, Right and Mid treat Nothing as empty, so Nothing comes back unchanged. A
  ''' lone quote gives "". Each end loses at most one quote, so """x""" gives ""x"".
  ''' </summary>
  Public Shared Function StripQuotes(ByVal strText As String) As String
    'removes any existing double quotes that enclose a string

    If Left(strText, 1) = """" Then
      strText = Mid(strText, 2)
    End If
    If Right(strText, 1) = """" Then
      strText = Left(strText, Len(strText) - 1)
    End If
    Return strText

  End Function

  ''' <summary>
  ''' Same rules as StripQuotes, applied to single quotes.
  ''' </summary>
  Public Shared Function StripSingleQuotes(ByVal strText As String) As String
    'removes any existing single quotes that enclose a string

    If Left(strText, 1) = "'" Then
      strText = Mid(strText, 2)
    End If
    If Right(strText, 1) = "'" Then
      strText = Left(strText, Len(strText) - 1)
    End If
    Return strText

  End Function
  ''' <summary>
  ''' Removes each &lt;!-- ... --&gt; block plus one CRLF straight after it. "a&lt;!--x--&gt;" &amp;
  ''' vbCrLf &amp; "b" gives "ab". xmlText must not be Nothing.
  ''' </summary>
  Public Shared Function RemoveXmlComments(ByVal xmlText As String) As String
    Dim idx1 As Integer
    Dim idx2 As Integer

    idx1 = xmlText.IndexOf("<!--")

    If idx1 < 0 Then
      Return xmlText
    Else
      While (idx1 >= 0)
        ' The + 3 moves past "-->".
        idx2 = xmlText.IndexOf("-->", idx1)
        If idx2 < 0 Then Exit While
        idx2 += 3

        ' Only a Windows line break is dropped, so a comment on its own line leaves no blank line.
        ' A bare LF stays.
        If xmlText.Substring(idx2).StartsWith(vbCrLf) Then
          idx2 += vbCrLf.Length
        End If
        xmlText = xmlText.Remove(idx1, idx2 - idx1)

        ' Searching again from idx1 is correct because the remaining text moved left into the
        ' removed span.
        idx1 = xmlText.IndexOf("<!--", idx1)
      End While

      Return xmlText
    End If

  End Function
  ''' <summary>
  ''' Rewrites the file in place. File.WriteAllText writes UTF-8 without a byte order mark, whatever
  ''' encoding was read.
  ''' </summary>
  Public Shared Sub RemoveXmlCommentsFromFile(ByVal filename As String)
    Dim strText As String = System.IO.File.ReadAllText(filename)
    strText = RemoveXmlComments(strText)
    System.IO.File.WriteAllText(filename, strText)
  End Sub

  ''' <summary>
  ''' Writes messages only, without stack traces. Each inner exception is indented four more spaces.
  ''' sb must not be Nothing when ex is given.
  ''' </summary>
  Public Shared Sub AddExceptionToStringBuilder(ByVal sb As StringBuilder, ByVal ex As Exception, _
                                                Optional ByVal indent As String = "")
    If ex IsNot Nothing Then
      sb.Append(indent)
      sb.AppendLine(ex.Message)
      If ex.InnerException IsNot Nothing Then
        AddExceptionToStringBuilder(sb, ex.InnerException, indent & "    ")
      End If
    End If
  End Sub

End Class
