Imports System.Text.RegularExpressions
Imports Lantarel.C6.Messages
Imports Lantarel.C6.Messages.MessageRaising
Imports System.Data.Common
Imports System.Diagnostics
Imports Lantarel



''' <summary>
''' Holds only shared helpers for connection strings. The private constructor below keeps the
''' class from being instantiated.
''' </summary>
Friend Class ZZConnectionStringMethods

    ''''
    '' Important Note:
    '' The connection strings must not contain "DataTypeCompatibility" or "Provider" keywords.
    '''

    Private Sub New()
    End Sub

    Shared Sub New()
    End Sub

#Region " Unit Tests "
    ''''''''''''''''''''''''''''''''' Unit Tests ''''''''''''''''''''''''''''''''''''''''''''''
    '' Purpose: Units test the functions in this class and continuously help while   ''
    ''          maintaining the code.                                               ''
    '''''''
    ' Run the unit tests and output the result.
    <Conditional("DEBUG")>
    Public Shared Sub RunUnitTests()
        ' Things are removed properly
        Debug.Assert(RemoveItemsFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345", {"uid", "user id", "pwd", "password"}) = "Server=machine\instance; Database=XYZ; Connect Timeout=15;", "ZZ-0110")
        ' An untouched condition
        Debug.Assert(RemoveItemsFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes;", {"uid", "user id", "pwd", "password"}) = "Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes;", "ZZ-0111")
        ' No key is removed here, so the input comes back verbatim and the missing trailing
        ' semicolon stays missing.
        Debug.Assert(RemoveItemsFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes", {"uid", "user id", "pwd", "password"}) = "Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes", "ZZ-0112")

        ' SQL Injection 1
        ' This shows that injection cannot be checked through this function alone, but should be done along with a whitelist for known correct values
        Debug.Assert(String.IsNullOrEmpty(CheckForInjection(Nothing)), "ZZ-0113")
        Debug.Assert(String.IsNullOrEmpty(CheckForInjection("")), "ZZ-0114")
        ' Connection strings always hold semicolons, so they pass only with blnAllowSemicolon
        ' set to True.
        Debug.Assert(CheckForInjection("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345", blnAllowSemicolon:=True) = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345", "ZZ-0115")
        ' This string is already rejected at the semicolon check, before the comment-mark
        ' check is reached.
        Debug.Assert(String.IsNullOrEmpty(CheckForInjection("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345; -- DELETE * FROM [Table]")), "ZZ-0116")

        '' Conn string sanitization
        Debug.Assert(GetSanitizedConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15;  Trusted_Connection=yes") = "Server=machine\instance; Database=XYZ; Connect Timeout=15;  Trusted_Connection=yes", "ZZ-0117")
        Debug.Assert(GetSanitizedConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=****", "ZZ-0118")
        ' The password "Connect" also occurs earlier, in "Connect Timeout". Masking starts at
        ' the pwd key, so that earlier text is left alone.
        Debug.Assert(GetSanitizedConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=Connect") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=****", "ZZ-0119")
        Debug.Assert(GetSanitizedConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345; abc=xyz") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=****; abc=xyz", "ZZ-0120")
        Debug.Assert(GetSanitizedConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=Connect; abc=xyz") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=****; abc=xyz", "ZZ-0121")
        ' With pwd first, its position is 1 and Left(..., 0) adds nothing in front.
        Debug.Assert(GetSanitizedConnStr("Pwd=Connect; Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty") = "Pwd=****; Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty", "ZZ-0122")

        ' Force Windows Authentication
        Debug.Assert(ForceWindowsAuthenticationInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15;  Trusted_Connection=yes") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=SSPI", "ZZ-0123")
        ' User Id and Pwd are dropped along with any existing Windows sign-in key, and then
        ' SSPI is appended.
        Debug.Assert(ForceWindowsAuthenticationInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=SSPI", "ZZ-0124")

        ' Check for Windows Authentication
        Debug.Assert(IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes"), "ZZ-0125")
        Debug.Assert(Not IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=no"), "ZZ-0126")
        Debug.Assert(IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=SSPI"), "ZZ-0127")
        Debug.Assert(IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=yes"), "ZZ-0128")
        Debug.Assert(Not IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=no"), "ZZ-0129")
        ' Integrated Security=SSPI wins even when credentials are also present.
        Debug.Assert(IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=SSPI; User Id=qwerty; Pwd=12345"), "ZZ-0130")
        Debug.Assert(Not IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345"), "ZZ-0131")

        ' Remove Windows Authentication Options
        Debug.Assert(RemoveWindowsAuthenticationFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty;  Pwd=12345") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty;  Pwd=12345", "ZZ-0132")
        ' Removing the last pair leaves the trailing semicolon of the pair before it.
        Debug.Assert(RemoveWindowsAuthenticationFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes") = "Server=machine\instance; Database=XYZ; Connect Timeout=15;", "ZZ-0133")
        Debug.Assert(RemoveWindowsAuthenticationFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=no") = "Server=machine\instance; Database=XYZ; Connect Timeout=15;", "ZZ-0134")
        Debug.Assert(RemoveWindowsAuthenticationFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=SSPI") = "Server=machine\instance; Database=XYZ; Connect Timeout=15;", "ZZ-0135")

    End Sub
    ''''''''''''''''''''''''' End of Unit Tests '''''''''''''''''''''''''''''''''''''''''''''''
#End Region

#Region " SQL Injection Check "
    ''''''''''''''''''''''''''''''''''' SQL Injection Check ''''''''''''''''''''''''''''''''''
    '' Purpose: Checks for SQL injection in the string                            ''
    '' Returns: The string or Nothing if invalid                                  ''
    '''''''
    ' This function ensures That the string doesn't contain  semi colons, single quotes, Or comment marks.

    Public Shared Function CheckForInjection(ByVal strText As String, Optional ByVal lngMaxLength As Integer = 0, Optional ByVal blnAllowSemicolon As Boolean = False) As String
        ' Check if text is nothing
        If String.IsNullOrEmpty(strText) Then
            ' Nothing and "" come back as given and raise no message, so an empty input is not
            ' reported as invalid.
            Return strText
        End If

        ' Check text length
        If lngMaxLength > 0 Then
            ' A limit of zero or less turns the length check off. The checks run in order and
            ' the first failure returns, so at most one message is raised per call.
            If strText.Length > lngMaxLength Then
                ' The rejected text is written into the message with any password masked.
                RaiseMessage(SeverityLevel.Error, "ZZ-0136", "Invalid text: " & GetSanitizedConnStr(strText))
                Return Nothing
            End If
        End If

        ' Check for semi colon
        If Not blnAllowSemicolon Then
            If strText.IndexOf(";"c) >= 0 Then
                RaiseMessage(SeverityLevel.Error, "ZZ-0137", "Invalid text: " & GetSanitizedConnStr(strText))
                Return Nothing
            End If
        End If

        ' Check for single Quote
        If strText.IndexOfAny({"%"c, "'"c}) >= 0 Then
            ' Reached for either a percent sign or a single quote. Both are refused whatever
            ' blnAllowSemicolon says.
            RaiseMessage(SeverityLevel.Error, "ZZ-0138", "Invalid text: " & GetSanitizedConnStr(strText))
            Return Nothing
        End If

        ' Check for comment marks
        If strText.IndexOf("--") >= 0 Then
            RaiseMessage(SeverityLevel.Error, "ZZ-0139", "Invalid text: " & GetSanitizedConnStr(strText))
            Return Nothing
        End If

        ' Text that passes every check is returned unchanged.
        Return strText
    End Function
    ''''''''''''''''''''''''''' End of SQL Injection Check '''''''''''''''''''''''''''''''''''''
#End Region ' SQL Injection Check

#Region " Connection String Manipulation "

    ''''''''''''''''''''''''''' Connection String Manipulation '''''''''''''''''''''''''''''''''
    '' Purpose: Handles strings that are to be converted into connection strings for   ''
    ''          connecting to a data base.                                          ''
    '''''''
    ' The connection string is sanitized (password replaced with *).
    Public Shared Function GetSanitizedConnStr(ByVal connectionString As String) As String
        ' Only the first pwd key and the first password key are masked. The second block runs
        ' on the result of the first.
        Dim connectionStringPart As String = ZZStringMethods.ExtractEnclosedString(connectionString, "pwd", ";", 0, -1, False)
        Dim intPosition As Integer
        ' Len gives 0 for Nothing or empty, and a nonzero length converts to True.
        If (Len(connectionStringPart)) Then
            ' A ';' is appended so a value at the very end, as in "Pwd=12345", still has a
            ' closing delimiter.
            connectionStringPart = ZZStringMethods.ExtractEnclosedString(connectionStringPart & ";", "=", ";", 0, -1, True)
            If (Len(connectionStringPart)) Then
                intPosition = InStr(connectionString, "pwd", vbTextCompare)
                ' InStr here ignores case. Replace with a start position returns only the text
                ' from that position on, so Left puts back the part before it. A count of 1
                ' masks just the first match after the key. For "Pwd=Connect; Server=..." the
                ' position is 1, Left yields "", and the result is "Pwd=****; Server=...".
                connectionString = Left(connectionString, intPosition - 1) & Replace(connectionString, connectionStringPart, "****", intPosition, 1)
            End If
        End If
        ' "password" does not contain "pwd", so the two blocks look for different keys.
        connectionStringPart = ZZStringMethods.ExtractEnclosedString(connectionString, "password", ";", 0, -1, False)
        If (Len(connectionStringPart)) Then
            connectionStringPart = ZZStringMethods.ExtractEnclosedString(connectionStringPart & ";", "=", ";", 0, -1, True)
            If (Len(connectionStringPart)) Then
                intPosition = InStr(connectionString, "password", vbTextCompare)
                connectionString = Left(connectionString, intPosition - 1) & Replace(connectionString, connectionStringPart, "****", intPosition, 1)
            End If
        End If
        Return connectionString
    End Function

    ' The connection string is to have the fixed up security options
    Public Shared Function ForceWindowsAuthenticationInConnStr(ByVal connectionString As String) As String
        ' First, remove the existing authentication options
        connectionString = RemoveItemsFromConnStr(connectionString, {cstrTC, cstrIS, "pwd", "password", "uid", "user id"})
        ' Then put the correct authentication options
        If Not IsWindowsAuthenticationEnabledInConnStr(connectionString) Then
            ' Worked example: "...; Connect Timeout=15;  Trusted_Connection=yes" becomes "...;
            ' Connect Timeout=15;" after removal. Here it becomes "...15;; Integrated
            ' Security=SSPI", and the ";;" is collapsed on return.
            connectionString &= "; " & cstrIS & "=SSPI"
        End If
        ' Collapses the ";;" formed when the stripped string already ended with a semicolon.
        Return RemoveDoubleSemiColons(connectionString)
    End Function


    ' Trusted_Connection -> YES | TRUE | NO | FALSE
    ' Integrated Security -> SSPI | YES | TRUE | NO | FALSE
    Private Const cstrTC = "Trusted_Connection"
    ''' <summary>
    ''' These key names are compared case-insensitively when pairs are removed.
    ''' </summary>
    Private Const cstrIS = "Integrated Security"

    ' Check for Windows Authentication
    Public Shared Function IsWindowsAuthenticationEnabledInConnStr(ByVal connectionString As String) As Boolean
        ' Trusted_Connection: YES | TRUE
        Select Case UCase(Trim(Replace(ZZStringMethods.ExtractEnclosedString(connectionString, cstrTC, ";", 0, -1, False), "=", "")))
            ' The key's text has "=" removed and is trimmed and upper-cased, so " yes" and
            ' "Yes" both match. Anything else, including "no" or a missing key, falls through
            ' to the Integrated Security check.
            Case "YES", "TRUE"
                Return True
        End Select
        ' Integrated Security: SSPI | YES | TRUE
        Select Case UCase(Trim(Replace(ZZStringMethods.ExtractEnclosedString(connectionString, cstrIS, ";", 0, -1, False), "=", "")))
            ' SSPI is accepted only for Integrated Security.
            Case "SSPI", "YES", "TRUE"
                Return True
        End Select
        ' User Id and Pwd play no part in the result.
        Return False
    End Function

    ''' <summary>
    ''' Both keys are removed whatever their value, so Trusted_Connection=no goes too.
    ''' </summary>
    Public Shared Function RemoveWindowsAuthenticationFromConnStr(ByVal connectionString As String) As String
        Return RemoveItemsFromConnStr(connectionString, {cstrTC, cstrIS})
    End Function

    ' The connection string is to have the specified key cleanedup and removed.
    Private Shared Function RemoveItemsFromConnStr(ByVal connectionString As String, ByVal keysToRemove() As String) As String
        Dim blnItemRemoved As Boolean = False
        ' Check for the null connstring
        If String.IsNullOrEmpty(connectionString) Then Return connectionString
        ' Separate out the keys
        Dim connectionStringKeyPairs() As String
        ' RemoveEmptyEntries drops segments that are exactly empty, as from ";;" or a trailing
        ' ";". A segment holding only spaces is kept.
        connectionStringKeyPairs = connectionString.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
        ' Remove the key and its pair if found
        For i As Integer = 0 To connectionStringKeyPairs.GetUpperBound(0)
            ' Only this local copy is trimmed. Kept pairs are rejoined with their original
            ' leading spaces.
            Dim strKeyPair As String = connectionStringKeyPairs(i)
            ' Null check
            If String.IsNullOrEmpty(strKeyPair) Then Continue For
            ' Trim the SpaceChar
            strKeyPair = strKeyPair.Trim
            ' Get the key value
            Dim keyValue() As String = strKeyPair.Split("="c)
            ' Continue if key is not found
            If keyValue.GetUpperBound(0) < 1 Then Continue For
            ' Remove key if it needs to be removed
            For Each strItemToBeRemoved As String In keysToRemove
                ' The key is matched trimmed and case-insensitively, and the value is ignored.
                ' A segment with no "=" was skipped above and is never removed.
                If String.Compare(keyValue(0).Trim, strItemToBeRemoved, True) = 0 Then
                    ' A Nothing entry joins as an empty string. Example: removing User Id and
                    ' Pwd from "...; Connect Timeout=15; User Id=qwerty; Pwd=12345" joins to
                    ' "...; Connect Timeout=15;;", which collapses to "...; Connect
                    ' Timeout=15;".
                    connectionStringKeyPairs(i) = Nothing
                    blnItemRemoved = True
                    ' Leaves only the inner loop once one key matches this pair.
                    Exit For
                End If
            Next
        Next
        ' Return as is if no key is removed
        If Not blnItemRemoved Then Return connectionString
        ' Remove double semi-colons and return
        Return RemoveDoubleSemiColons(String.Join(";", connectionStringKeyPairs))
    End Function

#End Region

#Region " Connection troubleshooting "
    ''''''''''''''''''''''''''''' Connection Troubleshooting ''''''''''''''''''''''''''''''''''''
    '' Purpose: Provides helpful information for troubleshooting connections.         ''
    '''''''
    ' This function  when fed with a connection string and an error, will raise messages useful for troubleshooting
    Friend Shared Sub RaiseMsgForTroubleshootingKnownConnectionErrors(ByVal strConnection As String, ByVal strConnectionErrorMsg As String)

        ' Conn.EMsg : 80040E4D -- Client unable to establish connection
        If InStr(1, strConnectionErrorMsg, "80040E4D", vbTextCompare) <> 0 Then RaiseMessage(SeverityLevel.Error, "ZZ-0140", "For error 80040E4D, Trusted_Connection=True is missing or User ID=___ is missing in the connection string")

    End Sub

    ' Check for the presence of expected statements in a connection string.
    Friend Shared Sub CheckConnStringForExpectedOptions(ByVal strConnection As String)
        ' Each pattern accepts a key only at the start, after optional whitespace, or right
        ' after a ';', with optional spaces before '='. The same word inside a value does not
        ' count. Two-word keys need exactly one space, as in "Data Source". A Nothing string
        ' makes Regex.IsMatch throw ArgumentNullException.
        Dim blnProvider As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Provider\s*=", RegexOptions.IgnoreCase)
        Dim blnServer As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Server\s*=", RegexOptions.IgnoreCase) _
                              OrElse Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Data Source\s*=", RegexOptions.IgnoreCase)
        Dim blnDatabase As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Database\s*=", RegexOptions.IgnoreCase) _
                              OrElse Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Initial Catalog\s*=", RegexOptions.IgnoreCase)
        ' Only the presence of the key is tested, not its value, so Trusted_Connection=no
        ' counts as set.
        Dim blnTrustedConn As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Trusted_Connection\s*=", RegexOptions.IgnoreCase) _
                              OrElse Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Integrated Security\s*=", RegexOptions.IgnoreCase)
        Dim blnUserID As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))User Id\s*=", RegexOptions.IgnoreCase) _
                              OrElse Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))uid\s*=", RegexOptions.IgnoreCase)
        Dim blnPassword As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))pwd\s*=", RegexOptions.IgnoreCase) _
                              OrElse Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Password\s*=", RegexOptions.IgnoreCase)
        Dim blnConnectTimeout As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Connect Timeout\s*=", RegexOptions.IgnoreCase)
        Dim blnDTC As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))DataTypeCompatibility\s*=", RegexOptions.IgnoreCase)

        ' Every check runs and raises its own message, so one call can raise several. Nothing
        ' is returned, so the caller gets no pass or fail result.
        If blnProvider Then
            RaiseMessage(SeverityLevel.Error, "ZZ-0141", "'Provider' is in the connection string; this keyword is not expected for .NET usage; Database connection attempt may fail")
        End If

        If Not blnServer Then
            RaiseMessage(SeverityLevel.Error, "ZZ-0142", "'Server' is missing in connection string; Database connection attempt may fail")
        End If

        If Not blnDatabase Then
            RaiseMessage(SeverityLevel.Error, "ZZ-0143", "'Database' is missing in connection string; Database connection attempt may fail")
        End If

        ' Either Windows sign-in key or a user key suppresses this message, whatever its
        ' value.
        If Not blnTrustedConn And Not blnUserID Then
            RaiseMessage(SeverityLevel.Error, "ZZ-0144", "'Trusted_Connection' and 'User ID' are missing in connection string, but one is expected; Database connection attempt may fail")
        End If

        ' Raised when exactly one of user and password is present. Both or neither pass.
        If blnUserID Xor blnPassword Then
            RaiseMessage(SeverityLevel.Error, "ZZ-0145", "'User ID' or 'Pwd' is missing in connection string; Database connection attempt may fail")
        End If

        ' This one is informational. No Error is raised when the timeout is missing.
        If Not blnConnectTimeout Then
            RaiseMessage(SeverityLevel.Information, "ZZ-0146", "'Connect Timeout' is missing in connection string")
        End If

        If blnDTC Then
            RaiseMessage(SeverityLevel.Error, "ZZ-0147", "'DataTypeCompatibility' is in connection string; this keyword is not expected for .NET usage; Database connection attempt may fail")
        End If

    End Sub

    ' Removes the double semicolons from the connectionstring
    Private Shared Function RemoveDoubleSemiColons(ByVal connectionString As String) As String
        ' Check for the null connstring
        If String.IsNullOrEmpty(connectionString) Then Return connectionString
        ' Look for double semi colon
        Do
            ' One Replace pass can leave pairs behind: ";;;" becomes ";;" and needs a second
            ' pass to reach ";". Separators with a space between them, as in "; ;", are not
            ' collapsed.
            connectionString = connectionString.Replace(";;", ";")
        Loop While connectionString.IndexOf(";;") >= 0
        Return connectionString
    End Function
#End Region

End Class
