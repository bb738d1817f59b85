Option Explicit On


Imports System.IO

''' <summary>
''' Shared string helpers. The PID parser relies on IsStringNZ and the char-pair
''' ExtractEnclosedString.
''' </summary>
Public Class StringRoutines

#Region "IsStringNZ"   'aka: NZ, Null-Zero

    <DebuggerStepThrough()> _
    Public Shared Function IsStringNZ(ByVal s As String) As Boolean
        Return String.IsNullOrEmpty(s)
    End Function

    ''' <summary>
    ''' Determines whether a string is null or 0-length
    ''' </summary>
    ''' <param name="o">The object to check</param>
    ''' <returns>True if either are satisfied</returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Shared Function IsStringNZ(ByVal o As Object) As Boolean
        If (o Is Nothing) Then
            Return True
        Else
            Dim s As String

            s = o.ToString()

            Return IsStringNZ(s)
        End If

    End Function

#End Region

#Region "IsStringNZS"  'aka: NZS, Null-Zero-Space

    <DebuggerStepThrough()> _
    Public Shared Function IsStringNZS(ByVal s As String) As Boolean
        Return (String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0)
    End Function

    ''' <summary>
    ''' Determine whether a string is null, 0-len, or only whitespace
    ''' </summary>
    ''' <param name="o">The object to check</param>
    ''' <returns>True if any of those are satisfied</returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Shared Function IsStringNZS(ByVal o As Object) As Boolean

        If (o Is Nothing) Then
            Return True
        Else
            Dim s As String

            s = o.ToString()

            Return (String.IsNullOrEmpty(s) OrElse s.Trim.Length = 0)
        End If
    End Function

#End Region

#Region "TruncateString"


    ''' <summary>
    ''' Return maximum number of characters in a string.
    ''' </summary>
    ''' <param name="text">The string to truncate</param>
    ''' <param name="maxLength">The max number of characters to keep</param>
    ''' <returns>The truncated string</returns>
    ''' <remarks>Null in = Null out</remarks>
    <DebuggerStepThrough()> _
    Public Shared Function TruncateString(ByVal text As String, ByVal maxLength As Integer) As String

        If (text Is Nothing) Then
            Return Nothing
        ElseIf (text.Length > maxLength) Then
            Return text.Substring(0, maxLength)
        Else
            Return text
        End If

    End Function

#End Region

#Region "ExtractEnclosedString"

    ''' <summary>
    ''' Function to extract string enclosed between the same enclosing character and
    ''' beginning where specified index of the input string. If ValueextractedString = ""
    ''' then the character string enclosed by the string could not be located.  ncludes
    ''' option for being case sensitive or insensitive.
    ''' </summary>
    ''' <param name="InputText">The string for search the enclosed string beginning at 
    ''' index identifed by argument "StartIndex".  If optional argument "StartIndex" is
    ''' not specified, the search goes from the beginning of the string.</param>
    ''' <param name="prefixAndSuffix">The optional character that begins the search
    ''' pattern, and ends the search pattern if only 2 arguments are passed.</param>
    ''' <param name="startIndex">OptionalIndex to begin the search. If not specified the
    ''' search begins at index = 0.</param>
    ''' <param name="caseSensitive">Set this argument to false to make the search char 
    ''' insensitive.</param>
    ''' <returns>«The string enclosed by the enclosing character.  If string is not located
    ''' returns empty string. </returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Overloads Shared Function ExtractEnclosedString(ByVal inputText As String, _
                                                           ByVal prefixAndSuffix As Char, _
                                                           Optional ByVal startIndex As Integer = 0, _
                                                           Optional ByVal caseSensitive As Boolean = True _
                                                           ) As String
        Dim firstIndex As Integer
        Dim secondIndex As Integer

        Dim searchText As String

        If IsStringNZ(inputText) = True Then
            Return ""
        End If

        'Convert to upper case if search is not case sensitive.
        If caseSensitive = False Then
            searchText = inputText.ToUpper
            prefixAndSuffix = Char.ToUpper(prefixAndSuffix)
        Else
            searchText = inputText
        End If

        'Get the first character index
        firstIndex = searchText.IndexOf(prefixAndSuffix, startIndex)
        If firstIndex = -1 Then
            'No match occurred.
            Return ""
        Else
            'Increment firstIndex to begin search after first enclosing char.
            firstIndex += 1
        End If

        'Get the 2nd character index (first index of beginning of search + 1)
        secondIndex = searchText.IndexOf(prefixAndSuffix, firstIndex)
        If secondIndex = -1 Then
            'Search goes to end of string
            Return inputText.Substring(firstIndex)
        Else
            Return inputText.Substring(firstIndex, secondIndex - firstIndex)
        End If

    End Function

    ''' <summary>
    ''' Function to extract string enclosed characters and beginning where specified index 
    ''' of the input string. If ValueextractedString = "" then the character string 
    ''' enclosed between the input characters could not be located.  ncludes option for
    ''' being case sensitive or insensitive.
    ''' </summary>
    ''' <param name="InputText">The string for search the enclosed string beginning at 
    ''' index identifed by argument "StartIndex".  If optional argument "StartIndex" is
    ''' not specified, the search goes from the beginning of the string.</param>
    ''' <param name="prefix">The optional character that begins the search pattern.</param>
    ''' <param name="suffix">The suffix character that ends the search pattern</param>
    ''' <param name="startIndex">OptionalIndex to begin the search. If not specified the
    ''' search begins at index = 0.</param>
    ''' <param name="caseSensitive">Set this argument to false to make the search char 
    ''' insensitive.</param>
    ''' <returns>«The string enclosed by the enclosing character.  If string is not located
    ''' returns empty string. </returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Overloads Shared Function ExtractEnclosedString(ByVal inputText As String, _
                                                           ByVal prefix As Char, ByVal suffix As Char, _
                                                           Optional ByVal startIndex As Integer = 0, _
                                                           Optional ByVal caseSensitive As Boolean = True) As String
        Dim firstIndex As Integer
        Dim secondIndex As Integer

        Dim searchText As String

        If IsStringNZ(inputText) = True Then
            Return ""
        End If

        'Convert to upper case if search is not case sensitive.
        If caseSensitive = False Then
            searchText = inputText.ToUpper
            prefix = Char.ToUpper(prefix)
            suffix = Char.ToUpper(suffix)
        Else
            searchText = inputText
        End If

        'Get the first character index
        firstIndex = searchText.IndexOf(prefix, startIndex)
        If firstIndex = -1 Then
            'No match occurred.
            Return ""
        End If

        'Increment firstIndex to begin search after first enclosing char.
        firstIndex += 1

        'Get the 2nd character index (first index of beginning of search + 1)
        secondIndex = searchText.IndexOf(suffix, firstIndex)
        If secondIndex = -1 Then
            'Search goes to end of string
            Return inputText.Substring(firstIndex)
        Else
            Return inputText.Substring(firstIndex, secondIndex - firstIndex)
        End If

    End Function

    ''' <summary>
    ''' Function to extract string enclosed between the beginning and ending strings where 
    ''' specified index of the input string. If ValueextractedString = "" then the         
    ''' character string "enclosed" between the input strings could not be located.       
    ''' Argument "NextIndexInString" will return the index in the string immediately  
    ''' following the encolosing character.  If Optional argument NextIndexInString is
    ''' not specified the return value will not be available  ncludes option for being
    ''' case sensitive or insensitive.
    ''' </summary>
    ''' <param name="inputText">The string for search the enclosed string beginning at 
    ''' index identifed by argument "StartIndex".  If optional argument "StartIndex" is
    ''' not specified, the search goes from the beginning of the string.</param>
    ''' <param name="prefix">String that begins the search pattern.</param>
    ''' <param name="suffix">Optional string that ends the search pattern.</param>
    ''' <param name="startIndex">Optional if the search is set to start beginning at some
    ''' index, or to start beginning other than the first index of the searched string.</param>
    ''' <param name="nextIndexInString">An optional byRef variable that, if variable is
    ''' passed and match was found, will contain the index in the string immediately
    ''' following the suffix.  If variable is passed and no match is found the return value
    ''' is -1.</param>
    ''' <param name="caseSensitive">Optional argument defaulted to true that when set to
    ''' false makes the search case insensitive.</param>
    ''' <returns>«The string enclosed by the enclosing character.  If string is not located
    ''' returns empty string. </returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function ExtractEnclosedString(ByVal inputText As String, _
                                                           ByVal prefix As String, _
                                                           Optional ByVal suffix As String = "", _
                                                           Optional ByVal startIndex As Integer = 0, _
                                                           Optional ByRef nextIndexInString As Integer = -1, _
                                                           Optional ByVal caseSensitive As Boolean = True) As String
        Dim firstIndex As Integer
        Dim secondIndex As Integer

        Dim searchText As String

        ' This is reset before the early returns, so a caller's variable never keeps an old value.
        nextIndexInString = -1
        If IsStringNZ(inputText) = True OrElse IsStringNZ(prefix) = True Then
            Return ""
        End If

        'First character of search approach.  If no second character then last
        If IsStringNZ(suffix) = True Then
            suffix = prefix
        End If

        'Convert to upper case if search is not case sensitive.
        If caseSensitive = False Then
            searchText = inputText.ToUpper
            prefix = prefix.ToUpper
            suffix = suffix.ToUpper
        Else
            searchText = inputText
        End If

        'Get the first character index
        firstIndex = searchText.IndexOf(prefix, startIndex)
        If firstIndex = -1 Then
            'No match occurred.
            Return ""
        End If

        'Increment firstIndex to begin search after the prefix.
        firstIndex += prefix.Length

        'Get the 2nd character index (first index of beginning of search + 1)
        secondIndex = searchText.IndexOf(suffix, firstIndex)
        ' Text is still returned here, but nextIndexInString stays -1 because no suffix was found.
        If secondIndex = -1 Then
            'Search goes to end of string
            Return inputText.Substring(firstIndex)
        End If

        'Set return value if ByRef variable was passed.  -1 will be returned if ByRef variable
        'was not passed.
        nextIndexInString = secondIndex + suffix.Length

        Return inputText.Substring(firstIndex, secondIndex - firstIndex)


    End Function

#End Region

#Region "Remove XML Comments"

    ''' <summary>
    ''' Return a string after XML comments have been removed. This routine cannot handle
    ''' nested comments. They will all get removed.
    ''' </summary>
    ''' <param name="xmlText">XML with comments that need to be removed. May be null, empty or whitespace</param>
    ''' <returns>XML without the comments</returns>
    ''' <remarks>-4 doesn't seem to parse XML with comments in each tag declaration, so I'm 
    ''' adding this function to strip out the comments.</remarks>
    Public Shared Function RemoveXmlComments(ByVal xmlText As String) As String
        Dim startCmtPos As Integer
        Dim cmtEndPos As Integer

        If IsStringNZ(xmlText) Then
            Return xmlText
        End If

        startCmtPos = xmlText.IndexOf("<!--")
        If startCmtPos < 0 Then
            Return xmlText
        End If

        While startCmtPos >= 0
            cmtEndPos = xmlText.IndexOf("-->", startCmtPos)
            If cmtEndPos < 0 Then
                Exit While
            End If
            cmtEndPos += 3
            'Watch for scenario where there is a return just after comment end
            If xmlText.Length >= cmtEndPos + vbCrLf.Length AndAlso (xmlText.Substring(cmtEndPos, vbCrLf.Length).StartsWith(vbCrLf)) Then
                cmtEndPos += vbCrLf.Length
            End If
            ' One CRLF right after "-->" is removed with the comment, so no blank line is left
            ' behind.
            xmlText = xmlText.Remove(startCmtPos, cmtEndPos - startCmtPos)
            ' The search resumes at startCmtPos because the removal shifted the following text
            ' left onto that index.
            startCmtPos = xmlText.IndexOf("<!--", startCmtPos)
        End While

        Return xmlText
    End Function

    ''' <summary>
    ''' This helper function will read the entire file contents, strip out all
    ''' comments from them and then overwrite the original file.
    ''' </summary>
    ''' <param name="filename">Name of file to process</param>
    ''' <remarks></remarks>
    Public Shared Sub RemoveXmlCommentsFromFile(ByVal filename As String)
        Dim fileContents As String
        Dim xmlFileNoComments As String

        fileContents = File.ReadAllText(filename)
        xmlFileNoComments = RemoveXmlComments(fileContents)
        File.WriteAllText(filename, xmlFileNoComments)
    End Sub

#End Region


End Class
