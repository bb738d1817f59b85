' Inspects, validates, masks and rewrites ADO.NET-style connection strings made of
' semicolon-separated key=value pairs, and reports problems through MessageRaising. Password
' masking and Windows-authentication detection find keys with
' ZZStringMethods.ExtractEnclosedString. Key removal instead splits on semicolons and compares
' trimmed key names without regard to case. Option checks use regexes that accept a key only at
' the start of the string or right after a semicolon. Removal and forcing both end in
' RemoveDoubleSemiColons, which collapses the empty slots left behind, and every error message
' carrying the rejected text first passes it through GetSanitizedConnStr so passwords are masked.
Imports System.Text.RegularExpressions
Imports Lantarel.C6.Messages

''' <summary>
''' Module to inspect and if necessary, modify an ADO.NET style connection string.
''' </summary>
Friend Module ZZConnectionStringMethods

    ''' <summary>
    ''' Key names shared by the removal and detection functions; the removal comparison ignores
    ''' case, so "trusted_connection" also matches.
    ''' </summary>
    Private Const cstrTC As String = "Trusted_Connection"
    Private Const cstrIS As String = "Integrated Security"

    ''' <summary>
    ''' The Conditional attribute drops calls to this sub from non-DEBUG builds. Each assertion's
    ''' second argument is the message code shown if that expectation fails.
    ''' </summary>
    <Conditional("DEBUG")>
    Public Sub RunUnitTests()

        ' Trace: splitting on ';' gives five entries, "User Id" and "Pwd" become Nothing, and the
        ' join yields "...Connect Timeout=15;;", which RemoveDoubleSemiColons collapses to the
        ' expected single trailing semicolon.
        Debug.Assert(RemoveItemsFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345", New String() {"uid", "user id", "pwd", "password"}) = "Server=machine\instance; Database=XYZ; Connect Timeout=15;", "ZZ-0110")
        ' No entry matches a key, so the input comes back untouched, trailing semicolon included,
        ' because nothing is rebuilt when nothing is removed.
        Debug.Assert(RemoveItemsFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes;", New String() {"uid", "user id", "pwd", "password"}) = "Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes;", "ZZ-0111")
        Debug.Assert(RemoveItemsFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes", New String() {"uid", "user id", "pwd", "password"}) = "Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes", "ZZ-0112")

        Debug.Assert(String.IsNullOrEmpty(CheckForInjection(Nothing)), "ZZ-0113")
        Debug.Assert(String.IsNullOrEmpty(CheckForInjection(String.Empty)), "ZZ-0114")
        Debug.Assert(CheckForInjection("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345", blnAllowSemicolon:=True) = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345", "ZZ-0115")
        ' With blnAllowSemicolon left False, this input is already rejected by the semicolon
        ' check, before the "--" check is reached.
        Debug.Assert(String.IsNullOrEmpty(CheckForInjection("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345; -- DELETE * FROM [Table]")), "ZZ-0116")

        Debug.Assert(GetSanitizedConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15;  Trusted_Connection=yes") = "Server=machine\instance; Database=XYZ; Connect Timeout=15;  Trusted_Connection=yes", "ZZ-0117")
        Debug.Assert(GetSanitizedConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=****", "ZZ-0118")
        ' The password value "Connect" also occurs earlier in "Connect Timeout". This case shows
        ' that the replacement starts at the password key and leaves that earlier text alone.
        Debug.Assert(GetSanitizedConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=Connect") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=****", "ZZ-0119")
        Debug.Assert(GetSanitizedConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345; abc=xyz") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=****; abc=xyz", "ZZ-0120")
        Debug.Assert(GetSanitizedConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=Connect; abc=xyz") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=****; abc=xyz", "ZZ-0121")
        Debug.Assert(GetSanitizedConnStr("Pwd=Connect; Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty") = "Pwd=****; Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty", "ZZ-0122")

        ' The removal leaves "...15;", appending "; Integrated Security=SSPI" makes ";;", and the
        ' final collapse gives the single semicolon expected here.
        Debug.Assert(ForceWindowsAuthenticationInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15;  Trusted_Connection=yes") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=SSPI", "ZZ-0123")
        Debug.Assert(ForceWindowsAuthenticationInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=SSPI", "ZZ-0124")


        Debug.Assert(IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes"), "ZZ-0125")
        Debug.Assert(Not IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=no"), "ZZ-0126")
        Debug.Assert(IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=SSPI"), "ZZ-0127")
        Debug.Assert(IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=yes"), "ZZ-0128")
        Debug.Assert(Not IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=no"), "ZZ-0129")
        Debug.Assert(IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=SSPI; User Id=qwerty; Pwd=12345"), "ZZ-0130")
        Debug.Assert(Not IsWindowsAuthenticationEnabledInConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty; Pwd=12345"), "ZZ-0131")


        Debug.Assert(RemoveWindowsAuthenticationFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty;  Pwd=12345") = "Server=machine\instance; Database=XYZ; Connect Timeout=15; User Id=qwerty;  Pwd=12345", "ZZ-0132")
        Debug.Assert(RemoveWindowsAuthenticationFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=yes") = "Server=machine\instance; Database=XYZ; Connect Timeout=15;", "ZZ-0133")
        Debug.Assert(RemoveWindowsAuthenticationFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Trusted_Connection=no") = "Server=machine\instance; Database=XYZ; Connect Timeout=15;", "ZZ-0134")
        Debug.Assert(RemoveWindowsAuthenticationFromConnStr("Server=machine\instance; Database=XYZ; Connect Timeout=15; Integrated Security=SSPI") = "Server=machine\instance; Database=XYZ; Connect Timeout=15;", "ZZ-0135")

    End Sub

    ''' <summary>
    ''' Returns the input unchanged when it passes every check and Nothing when a check fails, after
    ''' raising an error message. Null or empty input is passed straight back. The checks run in a
    ''' fixed order (length, semicolon, % or ', then "--"), so only the first failure is reported.
    ''' </summary>
    Public Function CheckForInjection(strText As String, Optional lngMaxLength As Integer = 0, Optional blnAllowSemicolon As Boolean = False) As String
        ' If the string is null, this is okay, just return null
        If String.IsNullOrEmpty(strText) Then
            Return strText
        End If

        ' Verify that the string is not too long
        If lngMaxLength > 0 Then
            ' A lngMaxLength of zero or less turns the length check off.
            If strText.Length > lngMaxLength Then
                MessageRaising.RaiseMessage(SeverityLevel.ErrorLevel, "ZZ-0136", "Invalid text: " & GetSanitizedConnStr(strText))
                Return Nothing
            End If
        End If

        ' Verify that there is not a ;
        ' Allow override of this value, so Conn_string can still use our checks
        If blnAllowSemicolon = False Then
            ' The semicolon check can be switched off so that whole connection strings, which need
            ' semicolons, can still go through the remaining checks.
            If strText.IndexOf(";"c) >= 0 Then
                'security violation - use of a semicolon
                MessageRaising.RaiseMessage(SeverityLevel.ErrorLevel, "ZZ-0137", "Invalid text: " & GetSanitizedConnStr(strText))
                Return Nothing
            End If
        End If


        ' Verify that there is not a % or an '
        Dim tests = {"%"c, "'"c}
        ' A single IndexOfAny call looks for either character in one pass.
        If strText.IndexOfAny(tests) >= 0 Then
            'security violation - use of a % or '
            MessageRaising.RaiseMessage(SeverityLevel.ErrorLevel, "ZZ-0138", "Invalid text: " & GetSanitizedConnStr(strText))
            Return Nothing
        End If

        ' Verify that there is not a --
        If strText.IndexOf("--") >= 0 Then
            'security violation - use of a --
            MessageRaising.RaiseMessage(SeverityLevel.ErrorLevel, "ZZ-0139", "Invalid text: " & GetSanitizedConnStr(strText))
            Return Nothing
        End If

        ' Everything passes, return a value
        Return strText
    End Function


    ''' <summary>
    ''' Masks the value of a "pwd" key and then of a "password" key with "****", keeping the key,
    ''' the '=' and the semicolons. Each key is handled once, at its first case-insensitive
    ''' occurrence.
    ''' </summary>
    Public Function GetSanitizedConnStr(connectionString As String) As String
        ' This function removes any password in the connection string

        Dim str As String
        Dim pwdStart As Integer

        Dim lngPosition = -1
        ' First extraction takes the text after "pwd" up to the next ';'. The second one, with ';'
        ' appended so a password at the end of the string is still closed, takes the value between
        ' '=' and ';'.
        str = ZZStringMethods.ExtractEnclosedString(connectionString, "pwd", ";", 0, lngPosition, False)
        If Len(str) <> 0 Then
            lngPosition = -1
            str = ZZStringMethods.ExtractEnclosedString(str + ";", "=", ";", 0, lngPosition, True)
            If Len(str) <> 0 Then
                ' Remove the password from the connection string, but keep the semicolons
                pwdStart = InStr(connectionString, "pwd", vbTextCompare)
                ' VB Replace with a start position returns only the text from that position on, so
                ' the Left part puts the prefix back. Starting at the key keeps an identical
                ' earlier substring intact: with "Connect Timeout=15; ... Pwd=Connect", only the
                ' second "Connect" becomes "****". Replace compares case-sensitively, so the
                ' extracted value must match exactly.
                connectionString = Left(connectionString, pwdStart - 1) & Replace(connectionString, str, "****", pwdStart, 1)
            End If
        End If

        lngPosition = -1
        ' Same two-step extraction for the long form of the key, run on the already masked string.
        str = ZZStringMethods.ExtractEnclosedString(connectionString, "password", ";", 0, lngPosition, False)
        If Len(str) <> 0 Then
            lngPosition = -1
            str = ZZStringMethods.ExtractEnclosedString(str + ";", "=", ";", 0, lngPosition, True)
            If Len(str) <> 0 Then
                ' Remove the password from the connection string, but keep the semicolons
                pwdStart = InStr(connectionString, "password", vbTextCompare)
                connectionString = Left(connectionString, pwdStart - 1) & Replace(connectionString, str, "****", pwdStart, 1)
            End If
        End If

        Return connectionString
    End Function

    ''' <summary>
    ''' Drops every authentication key, explicit credentials included, then makes sure integrated
    ''' security is requested.
    ''' </summary>
    Public Function ForceWindowsAuthenticationInConnStr(connectionString As String) As String
        ' This function removes any password in the connection string

        connectionString = RemoveItemsFromConnStr(connectionString, New String() {cstrTC, cstrIS, "pwd", "password", "uid", "user id"})

        ' Integrated Security=SSPI is appended only when the detection below finds no enabling
        ' value.
        If Not IsWindowsAuthenticationEnabledInConnStr(connectionString) Then
            ' When the string already ended with ';' this produces ";;", which the final collapse
            ' reduces.
            connectionString &= "; Integrated Security=SSPI"
        End If

        ' Trace: "...Connect Timeout=15; User Id=qwerty; Pwd=12345" becomes "...15;" after
        ' removal, then "...15;; Integrated Security=SSPI", then "...15; Integrated
        ' Security=SSPI".
        Return RemoveDoubleSemiColons(connectionString)
    End Function

    ''' <summary>
    ''' Trusted_Connection counts as enabled for YES or TRUE, and Integrated Security for SSPI, YES
    ''' or TRUE. The comparison uses trimmed, upper-cased text. A missing key or any other value
    ''' such as "no" gives False.
    ''' </summary>
    Public Function IsWindowsAuthenticationEnabledInConnStr(connectionString As String) As Boolean
        Dim strValue As String
        Dim lngPosition As Integer

        lngPosition = -1
        ' Every '=' is stripped from the extracted text so only the bare value is compared; "=yes"
        ' becomes "YES".
        strValue = UCase(Trim(Replace(ZZStringMethods.ExtractEnclosedString(connectionString, cstrTC, ";", 0, lngPosition, False), "=", "")))
        If strValue = "YES" OrElse strValue = "TRUE" Then
            Return True
        Else
            lngPosition = -1
            ' Integrated Security is consulted only when Trusted_Connection did not already enable
            ' it, so "Trusted_Connection=no; Integrated Security=SSPI" still returns True.
            strValue = UCase(Trim(Replace(ZZStringMethods.ExtractEnclosedString(connectionString, cstrIS, ";", 0, lngPosition, False), "=", "")))
            If strValue = "SSPI" OrElse strValue = "YES" OrElse strValue = "TRUE" Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Removes both authentication keys whatever their values are; any user id and password stay.
    ''' </summary>
    Public Function RemoveWindowsAuthenticationFromConnStr(connectionString As String) As String
        Return RemoveItemsFromConnStr(connectionString, New String() {cstrTC, cstrIS})
    End Function

    ''' <summary>
    ''' Blanks each entry whose trimmed key name equals one of keysToRemove, ignoring case, and
    ''' rejoins the rest with ';'. The input is returned as is when it is null or empty, or when
    ''' nothing matched.
    ''' </summary>
    Private Function RemoveItemsFromConnStr(connectionString As String, keysToRemove As String()) As String
        ' This function removes the given keys from the connection string.

        Dim removed As Boolean = False

        If String.IsNullOrEmpty(connectionString) Then
            Return connectionString
        End If

        ' RemoveEmptyEntries drops the empty piece after a trailing ';', so the rebuilt string
        ' never has a trailing empty slot.
        Dim splits As String() = connectionString.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)

        For i = 0 To splits.GetUpperBound(0)
            Dim item = splits(i)
            If Not String.IsNullOrEmpty(item) Then
                item = item.Trim()
                ' Only the first '=' separates the key; parts(0) alone is compared, so values that
                ' contain '=' do not affect the match.
                Dim parts As String() = item.Split("="c)
                ' Entries without any '=' are never removed.
                If parts.GetUpperBound(0) >= 1 Then
                    For Each key As String In keysToRemove
                        ' The trimmed copy is used only for this comparison. Kept entries go back
                        ' into the join with their original spacing, which is why "; Database=XYZ"
                        ' keeps its space.
                        If String.Compare(parts(0).Trim(), key, True) = 0 Then
                            ' Remove this item
                            splits(i) = Nothing
                            removed = True
                            Exit For
                        End If
                    Next
                End If
            End If
        Next

        ' Removed entries are Nothing, which String.Join writes as empty, leaving ";;" pairs that
        ' are collapsed before returning.
        If Not removed Then
            ' Don't remove anything
            Return connectionString
        End If

        ' joins the strings back into a semi colon delimited string
        Return RemoveDoubleSemiColons(String.Join(";", splits))
    End Function

    Friend Sub RaiseMsgForTroubleshootingKnownConnectionErrors(strConnection As String, strConnectionErrorMsg As String)
        ' Missing both Trusted Connection = True and User ID=___ in connection string.
        If InStr(1, strConnectionErrorMsg, "80040E4D", CompareMethod.Text) <> 0 Then
            ' The code is searched for in the error text without regard to case, and a hint
            ' message is raised when it is found.
            MessageRaising.RaiseMessage(SeverityLevel.ErrorLevel, "ZZ-0140", "For error 80040E4D, Trusted_Connection=True is missing or User ID=___ is missing in the connection string")
        End If
    End Sub

    ''' <summary>
    ''' Raises one message per problem found, so a single string can produce several messages.
    ''' Passing Nothing makes Regex.IsMatch throw ArgumentNullException.
    ''' </summary>
    Friend Sub CheckConnStringForExpectedOptions(strConnection As String)
        ' Each pattern accepts a key only at the start, after optional whitespace, or directly
        ' after ';', followed by optional whitespace and '='. A key name appearing in the middle
        ' of a value is therefore not counted.
        Dim blnProvider As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Provider\s*=", RegexOptions.IgnoreCase)

        ' Server and Database are either "Server" and "Database", or "Data source" and "Initial Catalog"
        Dim blnServer As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Server\s*=", RegexOptions.IgnoreCase) OrElse Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Data Source\s*=", RegexOptions.IgnoreCase)
        Dim blnDatabase As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Database\s*=", RegexOptions.IgnoreCase) OrElse Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Initial Catalog\s*=", RegexOptions.IgnoreCase)

        ' Trusted_Connection and User ID are either "Trusted_Connection" and "User ID", or "Integrated Security" and "uid"
        Dim blnTrusted_Connection As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Trusted_Connection\s*=", RegexOptions.IgnoreCase) OrElse Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Integrated Security\s*=", RegexOptions.IgnoreCase)
        Dim blnUserID As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))User Id\s*=", RegexOptions.IgnoreCase) OrElse Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))uid\s*=", RegexOptions.IgnoreCase)

        ' Pwd is either "Pwd" or "Password"
        Dim blnPwd As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))pwd\s*=", RegexOptions.IgnoreCase) OrElse Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Password\s*=", RegexOptions.IgnoreCase)
        Dim blnConnectTimeout As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))Connect Timeout\s*=", RegexOptions.IgnoreCase)

        Dim blnDataTypeCompatibility As Boolean = Regex.IsMatch(strConnection, "(^(\s)*|(;\s*))DataTypeCompatibility\s*=", RegexOptions.IgnoreCase)

        ' Provider does not need to be in the connection string and can be omitted,
        ' password does not need to be in the connection string -- obviously
        If blnProvider = True Then
            MessageRaising.RaiseMessage(SeverityLevel.ErrorLevel, "ZZ-0141", "'Provider' is in the connection string; this keyword is not expected for .NET usage; Database connection attempt may fail")
        End If

        If blnServer = False Then
            MessageRaising.RaiseMessage(SeverityLevel.ErrorLevel, "ZZ-0142", "'Server' is missing in connection string; Database connection attempt may fail")
        End If
        If blnDatabase = False Then
            MessageRaising.RaiseMessage(SeverityLevel.ErrorLevel, "ZZ-0143", "'Database' is missing in connection string; Database connection attempt may fail")
        End If
        ' Neither form of the authentication key and neither form of the user id key was found.
        If blnTrusted_Connection = False And blnUserID = False Then
            MessageRaising.RaiseMessage(SeverityLevel.ErrorLevel, "ZZ-0144", "'Trusted_Connection' and 'User ID' are missing in connection string, but one is expected; Database connection attempt may fail")
        End If
        ' Xor fires when exactly one of user id and password is present, for example "uid=x"
        ' without any "pwd" or "Password".
        If (blnUserID Xor blnPwd) Then
            MessageRaising.RaiseMessage(SeverityLevel.ErrorLevel, "ZZ-0145", "'User ID' or 'Pwd' is missing in connection string; Database connection attempt may fail")
        End If
        ' This is the only check raised at information level; every other check raises an error.
        If blnConnectTimeout = False Then
            MessageRaising.RaiseMessage(SeverityLevel.InformationLevel, "ZZ-0146", "'Connect Timeout' is missing in connection string")
        End If
        If blnDataTypeCompatibility = True Then
            MessageRaising.RaiseMessage(SeverityLevel.ErrorLevel, "ZZ-0147", "'DataTypeCompatibility' is in connection string; this keyword is not expected for .NET usage; Database connection attempt may fail")
        End If
    End Sub

    ''' <summary>
    ''' Null or empty input is returned unchanged.
    ''' </summary>
    Private Function RemoveDoubleSemiColons(connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then
            Return connectionString
        End If

        ' String.Replace works in a single pass over non-overlapping matches, so ";;;" becomes
        ' ";;" and needs a second pass to become ";". The loop repeats until no pair is left.
        ' Semicolons separated by a space, as in "; ;", are left alone.
        Do
            connectionString = connectionString.Replace(";;", ";")
        Loop Until connectionString.IndexOf(";;") < 0
        Return connectionString
    End Function


End Module
