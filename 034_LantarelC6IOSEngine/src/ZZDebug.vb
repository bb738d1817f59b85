' Parses bare switches and key=value arguments out of a raw command-line string, and loads one
' DAHS's settings from the Cedar INI file. Every typed parser in ZZCommandLineMethods calls
' ParseCmdLineArgString, which finds the first case-insensitive match of an item and reads up to
' the next slash that follows a space. GetDAHSIDFromCommandLine gives the ID that ZZIniFileWrapper
' is built from. The wrapper's constructor drives a late-bound COM object: it reads the INI,
' selects one DAHS, copies its values into read-only properties, then reads the redundancy entries
' from the same INI section through the Win32 profile API. LoadAllDefinedDahsEntries lists the
' DAHS entries in the INI and builds one wrapper per ID.
Imports Lantarel.C6.Clock
Imports Lantarel.C6.DataObjects
Imports Lantarel.C6.Messages
Imports Lantarel.C6.DBIL
Imports Lantarel.CemsDbApi
Imports Lantarel.C6.IOS.DataObjects
Imports Lantarel.C6.IOS.Engine.IOCore
Imports Lantarel.C6.IOS.Engine.ZZStringMethods

''' <summary>
''' Holds shared helpers only; the private constructor keeps the class from being instantiated.
''' </summary>
Friend Class ZZCommandLineMethods
    Private Sub New()
    End Sub

    Shared Sub New()
    End Sub

#If (DEBUG) Then
    ''' <summary>
    ''' The #If removes this method from release builds, and the Conditional attribute removes its
    ''' calls there too. Each assertion's message is the ID of its check.
    ''' </summary>
    <Conditional("DEBUG")>
    Public Shared Sub RunUnitTests()
        Debug.Assert(ParseCmdLineArgString(Nothing, "/id", True) Is Nothing, "ZZ-0001")
        Debug.Assert(ParseCmdLineArgString("", "/id", True) Is Nothing, "ZZ-0002")
        ' Without a trailing '=', an item is a bare switch, so being present returns an empty
        ' string rather than Nothing.
        Debug.Assert(ParseCmdLineArgString("/id", "/id", True) = "", "ZZ-0003")
        Debug.Assert(ParseCmdLineArgString("/id=", "/id=", True) Is Nothing, "ZZ-0004")
        Debug.Assert(ParseCmdLineArgString("/id=abc", "/id=", True) = "abc", "ZZ-0005")
        Debug.Assert(ParseCmdLineArgString("/id=abc def", "/id=", True) = "abc def", "ZZ-0006")
        Debug.Assert(ParseCmdLineArgString("/id=abc def /qqq", "/id=", True) = "abc def", "ZZ-0007")
        Debug.Assert(ParseCmdLineArgString("/id=""abc""", "/id=", True) = "abc", "ZZ-0008")
        Debug.Assert(ParseCmdLineArgString("/id=""abc def""", "/id=", True) = "abc def", "ZZ-0009")
        Debug.Assert(ParseCmdLineArgString("/dahsid=3 /id=abc /other", "/id=", True) = "abc", "ZZ-0010")
        Debug.Assert(ParseCmdLineArgString("/dahsid=3 /id=""abc def"" /other", "/id=", True) = "abc def", "ZZ-0011")
        Debug.Assert(ParseCmdLineArgString("/dahsid=3 /id=""abc def"" /other", "/id=", True) = "abc def", "ZZ-0012")
        ' With allowQuotes False the quotes stay in the value, which is why a quoted number fails
        ' in ParseCmdLineArgInteger (ZZ-0028).
        Debug.Assert(ParseCmdLineArgString("/dahsid=3 /id=""abc def"" /other", "/id=", False) = """abc def""", "ZZ-0013")
        ' Only the first occurrence of an item is read; later repeats are ignored.
        Debug.Assert(ParseCmdLineArgString("/id=3 /id=abc", "/id=", True) = "3", "ZZ-0014")
        Debug.Assert(Not ParseCmdLineArgDate(Nothing, "/date=").HasValue, "ZZ-0015")
        Debug.Assert(Not ParseCmdLineArgDate("", "/date=").HasValue, "ZZ-0016")
        Debug.Assert(Not ParseCmdLineArgDate("/id", "/date=").HasValue, "ZZ-0017")
        Debug.Assert(Not ParseCmdLineArgDate("/id /date", "/date=").HasValue, "ZZ-0018")
        Debug.Assert(ParseCmdLineArgDate("/id /date=""2013-4-19"" /abc", "/date=").GetValueOrDefault() = #4/19/2013#, "ZZ-0019")
        Debug.Assert(ParseCmdLineArgDate("/id /date=#4/19/2013# /abc", "/date=").GetValueOrDefault() = #4/19/2013#, "ZZ-0020")
        ' The slashes inside the date have no space before them, so they don't end the value.
        Debug.Assert(ParseCmdLineArgDate("/id /date=4/19/2013 /abc", "/date=").GetValueOrDefault() = #4/19/2013#, "ZZ-0021")
        Debug.Assert(ParseCmdLineArgDate("/date=4/19/2013", "/date=").GetValueOrDefault() = #4/19/2013#, "ZZ-0022")
        Debug.Assert(Not ParseCmdLineArgInteger(Nothing, "/id=").HasValue, "ZZ-0023")
        Debug.Assert(Not ParseCmdLineArgInteger("", "/id=").HasValue, "ZZ-0024")
        Debug.Assert(Not ParseCmdLineArgInteger("/id", "/id=").HasValue, "ZZ-0025")
        Debug.Assert(Not ParseCmdLineArgInteger("/id=", "/id=").HasValue, "ZZ-0026")
        Debug.Assert(ParseCmdLineArgInteger("/id=44", "/id=").GetValueOrDefault() = 44, "ZZ-0027")
        Debug.Assert(Not ParseCmdLineArgInteger("/id=""3""", "/id=").HasValue, "ZZ-0028")
        Debug.Assert(GetDAHSIDFromCommandLine(Nothing) = 0, "ZZ-0029")
        Debug.Assert(GetDAHSIDFromCommandLine("") = 0, "ZZ-0030")
        Debug.Assert(GetDAHSIDFromCommandLine("/DAHSID=3") = 3, "ZZ-0031")
        Debug.Assert(GetDAHSIDFromCommandLine(" ""other stuff"" /DAHSID=88  /otherstuff") = 88, "ZZ-0032")
    End Sub
#End If

    <DebuggerStepThrough()>
    Public Shared Function GetDAHSIDFromCommandLine(cmdLine As String) As Integer
        Try
            Dim dahsID As Integer? = ParseCmdLineArgInteger(cmdLine, "/DAHSID=")
            Return dahsID.GetValueOrDefault()
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Has three outcomes: Nothing when the item is absent or its value is blank, "" for a bare
    ''' switch that is present, otherwise the trimmed value.
    ''' </summary>
    Public Shared Function ParseCmdLineArgString(cmdLine As String, cmdLineItem As String, Optional allowQuotes As Boolean = True) As String
        If String.IsNullOrEmpty(cmdLine) Then
            Return Nothing
        End If

        ' Matches case-insensitively anywhere in the line, so "/DAHSID=3" is found for "/DAHSID="
        ' and "/dahsid=3" would be too.
        Dim itemPos As Integer = cmdLine.IndexOf(cmdLineItem, StringComparison.OrdinalIgnoreCase)
        If itemPos < 0 Then
            Return Nothing
        ElseIf Not cmdLineItem.EndsWith("=") Then
            Return ""
        End If

        Dim value As String
        Dim nextPos As Integer = itemPos
        ' Scans forward for the slash that starts the next argument. Example: "/dahsid=3 /id=abc
        ' /other" with "/id=" gives itemPos 10; the slash at 18 follows a space, so the value is
        ' Substring(14, 4) = "abc ", which is trimmed later.
        Do
            nextPos = cmdLine.IndexOf("/"c, nextPos + 1)
            If nextPos < 0 Then
                value = cmdLine.Substring(itemPos + cmdLineItem.Length)
                Exit Do
            ElseIf Not (nextPos > 0 AndAlso cmdLine(nextPos - 1) <> " "c) Then
                value = cmdLine.Substring(itemPos + cmdLineItem.Length, nextPos - (itemPos + cmdLineItem.Length))
                Exit Do
            End If
        Loop

        ' Trimming first lets a quoted value that is followed by a space still have its quotes
        ' removed, as the tests for "abc def" show.
        If allowQuotes Then
            value = value.Trim()
            value = ZZStringMethods.StripQuotes(value)
        End If

        value = value.Trim()
        ' An empty value counts as absent, so "/id=" with nothing after it returns Nothing
        ' (ZZ-0004).
        If value.Length <> 0 Then
            Return value
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Keeps quotes (allowQuotes False), so only unquoted integer text parses. Anything else,
    ''' including overflow, returns Nothing instead of throwing.
    ''' </summary>
    Public Shared Function ParseCmdLineArgInteger(cmdLine As String, cmdLineItem As String) As Integer?
        Dim result As Integer
        Dim value As String = ParseCmdLineArgString(cmdLine, cmdLineItem, False)
        If value IsNot Nothing Then
            If Integer.TryParse(value, result) Then
                Return result
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Quotes are allowed here, so "2013-4-19" in quotes parses (ZZ-0019).
    ''' </summary>
    Public Shared Function ParseCmdLineArgDate(cmdLine As String, cmdLineItem As String) As DateTime?
        Dim result As DateTime
        Dim value As String = ParseCmdLineArgString(cmdLine, cmdLineItem, True)
        If value IsNot Nothing Then
            value = value.Trim()
            ' Removes the # delimiters of a VB date-literal style value, as in #4/19/2013#.
            If value.StartsWith("#") AndAlso value.EndsWith("#") Then
                value = value.Substring(1, value.Length - 2)
            End If
            ' TryParse uses the current culture, so whether "4/19/2013" is read as month/day
            ' depends on the machine's settings.
            If DateTime.TryParse(value, result) Then
                Return result
            End If
        End If
        Return Nothing
    End Function

End Class

''' <summary>
''' Holds one DAHS section of the Cedar INI file as read-only values. Check IniSuccessfullyLoaded
''' before using the rest, which otherwise keep their defaults (Nothing, 0, False).
''' </summary>
Public Class ZZIniFileWrapper
    Public Sub New(dahsID As Integer)
        Me.New(dahsID, False, AppCategoryProcessorAffinity.NotApplicable, False)
    End Sub
    ''' <summary>
    ''' With throwExceptionOnInitializationFailure False, failures are reported through
    ''' IniSuccessfullyLoaded and a raised message; with it True, any failure surfaces as an
    ''' exception.
    ''' </summary>
    Public Sub New(dahsID As Integer, isNonInteractiveProcess As Boolean, setCpuAffinity As AppCategoryProcessorAffinity, throwExceptionOnInitializationFailure As Boolean)
        Static isCreateObjectInProgress As Boolean = False

        Dim attemptToReadIniSucceeded As Boolean = True

        ' Cleared first because each Exit Sub below leaves before the assignment at the end, so an
        ' early exit reports that the INI was not loaded.
        mIniSuccessfullyLoaded = False

        Try
            If isCreateObjectInProgress Then
                Debug.Assert("ZZ-0081")
                If throwExceptionOnInitializationFailure Then
                    Throw New Exception("[ZZ-0082] Only one call is allowed")
                End If

                isCreateObjectInProgress = True
                Exit Sub

            Else
                isCreateObjectInProgress = True

            End If

            Const objName As String = "C5Strings.DahsIniMain"

            ' Late-bound COM object created from its ProgID. Its members are resolved at run time,
            ' so a missing member fails only when it is called, and that failure goes to the Catch
            ' below.
            Dim activeXControl As Object = CreateObject(objName)

            With activeXControl
                ' ChooseDahs3 runs only after ReadCedarINI3 succeeds, and values are copied only
                ' after both succeed. In non-throwing mode a False result exits with nothing
                ' copied and no message raised.
                If Not .ReadCedarINI3(CInt(setCpuAffinity), isNonInteractiveProcess, True) Then
                    If throwExceptionOnInitializationFailure Then
                        ' Thrown inside the Try, so the Catch below wraps it again as ZZ-0085,
                        ' with this exception as the inner one.
                        Throw New Exception("[ZZ-0083] ActiveX component could not read Cedar INI file")

                    End If

                    Exit Sub

                End If

                If Not .ChooseDahs3(dahsID, isNonInteractiveProcess, True) Then
                    If throwExceptionOnInitializationFailure Then
                        Throw New Exception(String.Format("[ZZ-0084] ActiveX component could not find DAHS ID '{0}' in Cedar INI file", dahsID))

                    End If

                    Exit Sub

                End If

                ' DahsID is taken from the COM object rather than from the argument, after
                ' ChooseDahs3 accepted that argument.
                mDahsID = CInt(.DahsID)
                mSiteID = .SiteID

                mSqlConnectionString_Alarms = .SqlConnectionString_Alarms
                mSqlConnectionString_Config = .SqlConnectionString_Config
                mSqlConnectionString_Data = .SqlConnectionString_Data
                mSqlConnectionString_DataShortTerm = .SqlConnectionString_DataShortTerm
                mSqlConnectionString_Realtime = .SqlConnectionString_Realtime

                mCedarDir = .CedarDir

                mDahsComputerName = .DahsComputerName
                mDahsDescription = .DahsDescription
                mCedarLogsDir = .CedarLogsDir

                mLocalComputerName = .LocalComputerName
                mPrimaryBackupDir = .PrimaryBackupDir
                mSecondaryBackupDir = .SecondaryBackupDir

                mCedarSystemDir = .CedarSystemDir
                mTempDir = .TempDir

                mAutoOutputEnabled = .AutoOutputEnabled
                mHDREnabled = .HDREnabled
                mExtraTraceMsgsEnabled = .ExtraTraceMsgsEnabled
                ' The COM reader does not hold the redundancy entries: they are read from the same
                ' section of the INI file it found.
                ReadRedundancyEntries(.ActualCedarINI, "Dahs" & mDahsID)

            End With

        Catch ex As Exception
            ' Catches both COM failures and the exceptions thrown above. In throwing mode the
            ' original is kept as the inner exception.
            If throwExceptionOnInitializationFailure Then
                Throw New Exception("[ZZ-0085] Could not load INI file", ex)

            Else
                RaiseMessage(msgAppErrorResponseRequired, "ZZ-0086", "Could not load INI file.", ex)
                attemptToReadIniSucceeded = False

            End If

        End Try

        ' Becomes True only when the end of the Try is reached without an exception.
        mIniSuccessfullyLoaded = attemptToReadIniSucceeded

    End Sub

    Public ReadOnly Property IniSuccessfullyLoaded As Boolean
        <DebuggerStepThrough()>
        Get
            Return mIniSuccessfullyLoaded
        End Get
    End Property

    Public ReadOnly Property DahsID As Integer
        <DebuggerStepThrough()>
        Get
            Return mDahsID
        End Get
    End Property
    Private mDahsID As Integer

    Public ReadOnly Property SiteID As String
        <DebuggerStepThrough()>
        Get
            Return mSiteID
        End Get
    End Property
    Private mSiteID As String

    Public ReadOnly Property SqlConnectionString_Alarms As String
        <DebuggerStepThrough()>
        Get
            Return mSqlConnectionString_Alarms
        End Get
    End Property
    Private mSqlConnectionString_Alarms As String

    Public ReadOnly Property SqlConnectionString_Config As String
        <DebuggerStepThrough()>
        Get
            Return mSqlConnectionString_Config
        End Get
    End Property
    Private mSqlConnectionString_Config As String

    Public ReadOnly Property SqlConnectionString_Data As String
        <DebuggerStepThrough()>
        Get
            Return mSqlConnectionString_Data
        End Get
    End Property
    Private mSqlConnectionString_Data As String

    Public ReadOnly Property SqlConnectionString_DataShortTerm As String
        <DebuggerStepThrough()>
        Get
            Return mSqlConnectionString_DataShortTerm
        End Get
    End Property
    Private mSqlConnectionString_DataShortTerm As String

    Public ReadOnly Property SqlConnectionString_Realtime As String
        <DebuggerStepThrough()>
        Get
            Return mSqlConnectionString_Realtime
        End Get
    End Property
    Private mSqlConnectionString_Realtime As String

    Public ReadOnly Property CedarDir As String
        <DebuggerStepThrough()>
        Get
            Return mCedarDir
        End Get
    End Property
    Private mCedarDir As String

    Public ReadOnly Property DahsComputerName As String
        <DebuggerStepThrough()>
        Get
            Return mDahsComputerName
        End Get
    End Property
    Private mDahsComputerName As String

    Public ReadOnly Property DahsDescription As String
        <DebuggerStepThrough()>
        Get
            Return mDahsDescription
        End Get
    End Property
    Private mDahsDescription As String

    Public ReadOnly Property CedarLogsDir As String
        <DebuggerStepThrough()>
        Get
            Return mCedarLogsDir
        End Get
    End Property
    Private mCedarLogsDir As String

    Public ReadOnly Property LocalComputerName As String
        <DebuggerStepThrough()>
        Get
            Return mLocalComputerName
        End Get
    End Property
    Private mLocalComputerName As String

    Public ReadOnly Property TempDir As String
        <DebuggerStepThrough()>
        Get
            Return mTempDir
        End Get
    End Property
    Private mTempDir As String

    Public ReadOnly Property CedarSystemDir As String
        <DebuggerStepThrough()>
        Get
            Return mCedarSystemDir
        End Get
    End Property
    Private mCedarSystemDir As String

    Public ReadOnly Property PrimaryBackupDir As String
        <DebuggerStepThrough()>
        Get
            Return mPrimaryBackupDir
        End Get
    End Property
    Private mPrimaryBackupDir As String

    Public ReadOnly Property SecondaryBackupDir As String
        <DebuggerStepThrough()>
        Get
            Return mSecondaryBackupDir
        End Get
    End Property
    Private mSecondaryBackupDir As String

    Public ReadOnly Property AutoOutputEnabled As Boolean
        <DebuggerStepThrough()>
        Get
            Return mAutoOutputEnabled
        End Get
    End Property
    Private mAutoOutputEnabled As Boolean

    Public ReadOnly Property HDREnabled As Boolean
        <DebuggerStepThrough()>
        Get
            Return mHDREnabled
        End Get
    End Property
    Private mHDREnabled As Boolean

    Public ReadOnly Property ExtraTraceMsgsEnabled As Boolean
        <DebuggerStepThrough()>
        Get
            Return mExtraTraceMsgsEnabled
        End Get
    End Property
    Private mExtraTraceMsgsEnabled As Boolean

    Private mIniSuccessfullyLoaded As Boolean

#Region "Redundant DAS"
    ''' <summary>
    ''' This DAHS's part in a redundant pair (INI entry RedundantDasRole); Standalone when the entry is
    ''' missing or not one of these names.
    ''' </summary>
    Public Enum RedundantDasRoleOptions
        Standalone = 0
        Primary = 1
        Secondary = 2
    End Enum

    ''' <summary>
    ''' These auto-properties are set through their backing fields in ReadRedundancyEntries. The
    ''' role keeps its default Standalone (0) when the entry can't be used.
    ''' </summary>
    Public ReadOnly Property RedundantDasRole As RedundantDasRoleOptions
    Public ReadOnly Property RedundantDASSyncStagingEnabled As Boolean
    Public ReadOnly Property RedundantDASSyncCompareEnabled As Boolean
    Public ReadOnly Property RedundantDASSyncMergeEnabled As Boolean

    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpSectionName As String, ByVal lpKeyName As String, ByVal lpDefault As String,
        ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Int32, ByVal lpFileName As String) As Int32

    ''' <summary>
    ''' Returns the trimmed text of one key, or "" when the key or section is missing, because "" is
    ''' passed as the default.
    ''' </summary>
    Private Shared Function ReadIniEntry(iniFile As String, section As String, key As String) As String
        ' The buffer is 255 characters, so a longer entry is cut short by GetPrivateProfileString,
        ' which also leaves room for the terminating null.
        Dim sbText As New System.Text.StringBuilder(New String(" "c, 255))
        GetPrivateProfileString(section, key, "", sbText, sbText.Length, iniFile)
        Return sbText.ToString.Trim
    End Function

    ''' <summary>
    ''' The sync entries are on unless the INI turns them off, as its other flags: a number (0 is off)
    ''' or "NO".
    ''' </summary>
    Private Shared Function ReadIniFlag(iniFile As String, section As String, key As String) As Boolean
        Dim text As String = ReadIniEntry(iniFile, section, key)
        ' "0" gives False and any other number gives True. Otherwise only "NO" in any case turns
        ' the flag off, so a missing entry (""), "false" or "off" all give True.
        If IsNumeric(text) Then Return CBool(text)
        Return StrComp(text, "NO", CompareMethod.Text) <> 0
    End Function

    Private Sub ReadRedundancyEntries(iniFile As String, section As String)
        Dim role As RedundantDasRoleOptions
        ' Enum.TryParse ignores case and also accepts numeric text. IsDefined then rejects values
        ' such as "7" or "Primary, Secondary" (which combine to 3), leaving the role unchanged.
        If [Enum].TryParse(ReadIniEntry(iniFile, section, "RedundantDasRole"), True, role) AndAlso [Enum].IsDefined(GetType(RedundantDasRoleOptions), role) Then _RedundantDasRole = role
        ' Each flag is read on its own and defaults to on, as ReadIniFlag shows.
        _RedundantDASSyncStagingEnabled = ReadIniFlag(iniFile, section, "RedundantDASSyncStagingEnabled")
        _RedundantDASSyncCompareEnabled = ReadIniFlag(iniFile, section, "RedundantDASSyncCompareEnabled")
        _RedundantDASSyncMergeEnabled = ReadIniFlag(iniFile, section, "RedundantDASSyncMergeEnabled")
    End Sub

    ''' <summary>
    ''' One wrapper for each DAHS section of the INI file, in DAHS ID order; empty when the INI file
    ''' cannot be read. The INI file is only read (readOnly). displayDahsLoadedMsg raises a message for
    ''' each section loaded.
    ''' </summary>
    Public Shared Function LoadAllDefinedDahsEntries([readOnly] As Boolean, displayDahsLoadedMsg As Boolean) As IReadOnlyList(Of ZZIniFileWrapper)
        ' If ReadCedarINI3 returns False, the list is returned empty. An exception from
        ' CreateObject or the COM calls is not caught here and reaches the caller.
        Dim result As New List(Of ZZIniFileWrapper)
        Dim activeXControl As Object = CreateObject("C5Strings.DahsIniMain")
        If activeXControl.ReadCedarINI3(CInt(AppCategoryProcessorAffinity.NotApplicable), False, True) Then
            For Each dahsEntry As Object In activeXControl.DahsEntries
                ' Each wrapper creates its own COM object and reads the INI again for its ID. The
                ' one-argument constructor doesn't throw, so a wrapper that failed to load is
                ' still added, with IniSuccessfullyLoaded False.
                Dim wrapper As New ZZIniFileWrapper(CInt(dahsEntry.DahsID))
                If displayDahsLoadedMsg Then
                    RaiseMessage(SeverityLevel.InfoOnly, "ZZ-0242", String.Format("Loaded DAHS {0}: SiteID '{1}', DahsComputerName '{2}', RedundantDasRole {3}",
                                                                           wrapper.DahsID, wrapper.SiteID, wrapper.DahsComputerName, wrapper.RedundantDasRole))
                End If
                result.Add(wrapper)
            Next
        End If
        Return result
    End Function
#End Region

#Region "Process CPU affinity"
    ''' <summary>
    ''' Passed to ReadCedarINI3 as its integer value; the wrapper itself does nothing else with it.
    ''' </summary>
    Public Enum AppCategoryProcessorAffinity
        NotApplicable = 0
        IOS = 1
        DM = 2
        RG = 3
        DBE = 4
        DR = 5
    End Enum
#End Region

End Class
