' Finds a configuration INI file by walking up the folder tree, parses its numbered sections into
' validated per-DAHS entries, and then exposes the values of one chosen entry through read-only
' properties. ReadCedarINI3, or its two shorter wrappers, must run first on an instance; it
' locates the file, loads sections 1 to 99 through the Win32 GetPrivateProfileString call, selects
' the lowest valid entry and creates that entry's folders. ChooseDahs, ChooseDahs2, ChooseDahs3
' and ChooseDahs4 can then switch the active entry by number or by site ID, copying its values
' into the private fields that the properties return. Errors and informational notes are not
' thrown to callers; they collect in a list read through Problems.
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.IO


''' <summary>
''' Until ReadCedarINI3 or a ChooseDahs call selects an entry, every per-DAHS property returns the
''' VB default for its type: 0, False or Nothing.
''' </summary>
Public Class ZZDahsIniMain

    ''' <summary>
    ''' ChooseDahs4 keeps only this many leading characters of the trimmed, upper-cased site ID it
    ''' is given before it compares that ID.
    ''' </summary>
    Private Const clngSiteIDMaxLength As Integer = 10

    ''' <summary>
    ''' ReadCedarINI_FindINI looks for this file name in each folder it visits.
    ''' </summary>
    Private Const cstrCedarIniFileName As String = "Cedar5.INI"
    
    ''' <summary>
    ''' The "|" is replaced by the DAHS number, so DAHS 12 reads from section "Dahs12".
    ''' </summary>
    Private Const cstrIniFileSection_DahsX As String = "Dahs|"
    Private Const cstrIniFileItem_SiteID As String = "SiteID"
    Private Const cstrIniFileItem_DahsComputerName As String = "DahsComputerName"
    Private Const cstrIniFileItem_DahsDescription As String = "DahsDescription"
    Private Const cstrIniFileItem_HDREnable As String = "HDR"
    Private Const cstrIniFileItem_AutoOutputEnabled As String = "AutoOutputEnabled"
    Private Const cstrIniFileItem_ExtraTraceMsgsEnabled As String = "TraceEnabled"
    Private Const cstrIniFileItem_LogFlushEnabled As String = "LogFlushEnabled"
    Private Const cstrIniFileItem_ReportsURL As String = "ReportsURL"
    ''' <summary>
    ''' The five ADO keys that follow are each required, except the Noninteractive ones; a blank
    ''' Noninteractive value falls back to the matching interactive value.
    ''' </summary>
    Private Const cstrIniFileItem_SQLConnectionString_Alarms_ADO As String = "SQLAlarms"
    Private Const cstrIniFileItem_SQLConnectionString_Config_ADO As String = "SQLConfig"
    Private Const cstrIniFileItem_SQLConnectionString_Data_ADO As String = "SQLData"
    Private Const cstrIniFileItem_SQLConnectionString_DataShortTerm_ADO As String = "SQLDataShortTerm"
    Private Const cstrIniFileItem_SQLConnectionString_Realtime_ADO As String = "SQLRealtime"
    Private Const cstrIniFileItem_SQLConnectionString_AlarmsNoninteractive_ADO As String = "SQLAlarmsNoninteractive"
    Private Const cstrIniFileItem_SQLConnectionString_ConfigNoninteractive_ADO As String = "SQLConfigNoninteractive"
    Private Const cstrIniFileItem_SQLConnectionString_DataNoninteractive_ADO As String = "SQLDataNoninteractive"
    Private Const cstrIniFileItem_SQLConnectionString_DataShortTermNoninteractive_ADO As String = "SQLDataShortTermNoninteractive"
    Private Const cstrIniFileItem_SQLConnectionString_RealtimeNoninteractive_ADO As String = "SQLRealtimeNoninteractive"
    ''' <summary>
    ''' These .NET keys are optional; a blank value is derived from the matching ADO string by
    ''' ConvertADOConnectionStringToDotNet.
    ''' </summary>
    Private Const cstrIniFileItem_SQLConnectionString_Alarms_DotNet As String = "SQLAlarms.NET"
    Private Const cstrIniFileItem_SQLConnectionString_Config_DotNet As String = "SQLConfig.NET"
    Private Const cstrIniFileItem_SQLConnectionString_Data_DotNet As String = "SQLData.NET"
    Private Const cstrIniFileItem_SQLConnectionString_DataShortTerm_DotNet As String = "SQLDataShortTerm.NET"
    Private Const cstrIniFileItem_SQLConnectionString_Realtime_DotNet As String = "SQLRealtime.NET"
    Private Const cstrIniFileItem_SQLConnectionString_AlarmsNoninteractive_DotNet As String = "SQLAlarmsNoninteractive.NET"
    Private Const cstrIniFileItem_SQLConnectionString_ConfigNoninteractive_DotNet As String = "SQLConfigNoninteractive.NET"
    Private Const cstrIniFileItem_SQLConnectionString_DataNoninteractive_DotNet As String = "SQLDataNoninteractive.NET"
    Private Const cstrIniFileItem_SQLConnectionString_DataShortTermNoninteractive_DotNet As String = "SQLDataShortTermNoninteractive.NET"
    Private Const cstrIniFileItem_SQLConnectionString_RealtimeNoninteractive_DotNet As String = "SQLRealtimeNoninteractive.NET"
    ''' <summary>
    ''' A missing BackupDir is reported, but unlike CedarDir it does not make the entry unusable.
    ''' </summary>
    Private Const cstrIniFileItem_PrimaryBackupDir As String = "BackupDir"
    Private Const cstrIniFileItem_CedarDir As String = "CedarDir"
    Private Const cstrIniFileItem_LogsDir As String = "LogsDir"

    ''' <summary>
    ''' This section has no DAHS number, so every entry is given the same masks from it.
    ''' </summary>
    Private Const cstrIniFileSection_AffinityMasks As String = "AffinityMasks"
    Private Const cstrIniFileItem_AffinityMask_IOS As String = "IOS"
    Private Const cstrIniFileItem_AffinityMask_DR As String = "DR"
    Private Const cstrIniFileItem_AffinityMask_DM As String = "DM"
    Private Const cstrIniFileItem_AffinityMask_RG As String = "RG"
    Private Const cstrIniFileItem_AffinityMask_DBE As String = "DBE"

    Private Const cstrSystemDir As String = "System"
    Private Const cstrTempDir As String = "Temp"
    ''' <summary>
    ''' This subfolder name is appended to CedarDir when an entry leaves LogsDir blank.
    ''' </summary>
    Private Const cstrLogsDir As String = "Logs"
    Private Const cstrSecondaryBackupDir As String = "SecondaryBackup"
    ''' <summary>
    ''' This subfolder is placed under the system folder, not under CedarDir.
    ''' </summary>
    Private Const cstrCustomReportTemplatesDir As String = "CustomReportTemplates"

    ''' <summary>
    ''' Holds both errors and informational notes, each prefixed with a ZZ code, so a non-empty list
    ''' does not on its own mean that loading failed.
    ''' </summary>
    Private mProblemsList As List(Of String)
    ''' <summary>
    ''' Full path of the INI file that was found; it is empty after a failed search and is copied
    ''' into instances made by ChooseDahs4GetNewInstanceWithSingleDahsInfo.
    ''' </summary>
    Private mstrActualCedarINI As String
    ''' <summary>
    ''' True when the selected entry's DahsComputerName differs, ignoring case, from this machine's
    ''' name at the moment of selection.
    ''' </summary>
    Private mblnSelectedDahsIsRemote As Boolean

    ''' <summary>
    ''' Holds only entries that passed validation, in ascending DahsID order, because the loader
    ''' fills it in a loop from 1 to 99.
    ''' </summary>
    Private mobjDahsEntries As List(Of ZZDahsIniEntry)
    ''' <summary>
    ''' Holds the same entries as mobjDahsEntries, keyed by DahsID, for lookup by
    ''' SetPathsForThisDahsToUse; both collections are always added to together.
    ''' </summary>
    Private mobjDahsEntriesDict As Dictionary(Of Integer, ZZDahsIniEntry)

    ''' <summary>
    ''' Every field from here down to mstrSqlRealtime is overwritten as one set by
    ''' SetPathsForThisDahsToUse; mstrLocalComputerName is the exception, set once in the
    ''' constructor.
    ''' </summary>
    Private mlngDahsID As Integer              ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrSiteID As String            ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrDahsDescription As String   ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrDahsComputerName As String  ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrLocalComputerName As String  ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mblnHDREnabled As Boolean       ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mblnAutoOutputEnabled As Boolean       ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mlngAutoOutputEnabledComplete As AutoOutputEnabledCompleteEnum   ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mlngAutoOutputEnabledTimeout As Integer       ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mblnExtraTraceMsgsEnabled As Boolean       ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mblnLogFlushEnabled As Boolean       ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrReportsURL As String       ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID

    Private mstrCedarDir As String         ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrCedarSystemDir As String         ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrLogsDir As String          ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    ''' <summary>
    ''' Always the selected logs folder plus "\MailLogs"; no INI key sets it.
    ''' </summary>
    Private mstrMailLogsDir As String      ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrCustomReportTemplatesDir As String      ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrPrimaryBackupDir As String ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrSecondaryBackupDir As String ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrTempDir As String          ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID

    ''' <summary>
    ''' Which of the four stored connection-string sets these five fields receive depends on the
    ''' interactive and .NET flags passed at selection.
    ''' </summary>
    Private mstrSqlAlarms As String         ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrSqlConfig As String         ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrSqlData As String           ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrSqlDataShortTerm As String  ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID
    Private mstrSqlRealtime As String       ' PRIVATE - the active DAHS number is exposed via PROPERTIES which are initialized based on mlngDahsID


    ''' <summary>
    ''' Creates empty collections so that Problems and DahsEntries work before any INI file has been
    ''' read.
    ''' </summary>
    Public Sub New()
        ' This machine name is captured once here, while SelectedDahsIsRemote compares against the
        ' name read at each selection.
        mstrLocalComputerName = My.Computer.Name
        mobjDahsEntries = New List(Of ZZDahsIniEntry)
        mobjDahsEntriesDict = New Dictionary(Of Integer, ZZDahsIniEntry)
        mProblemsList = New List(Of String)
    End Sub

    ''' <summary>
    ''' Returns a read-only wrapper over the live list, so messages added later also show through a
    ''' wrapper obtained earlier.
    ''' </summary>
    Public Function Problems() As ReadOnlyCollection(Of String)
        Return mProblemsList.AsReadOnly
    End Function

    ' Do NOT make this public - use ReadStringFromIniFile instead
    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="GetPrivateProfileString",
        CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Private Shared Function APIGetPrivateProfileString(
                                           <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpSectionName As String,
                                           <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String,
                                           <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String,
                                           ByVal lpReturnedString As StringBuilder,
                                           ByVal nSize As Int32,
                                           <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Int32
    End Function

    ''' <summary>
    ''' Every INI value in this class passes through this method, and callers treat an empty result
    ''' as a missing key; a failed API call is also recorded as ZZ-0161 and returns empty rather
    ''' than throwing.
    ''' </summary>
    Private Function ReadStringFromIniFile(ByVal filename As String, ByVal sectionName As String, ByVal keyName As String) As String
        ' Returns setting from a section that exists in an INI file.
        ' Parameters: 
        ' filename      (input)     - Ini file name.
        ' sectionName   (input)     - Section in Ini file.
        ' keyName       (input)     - Setting to get.
        ' Returns string from file, or an empty string if not found.

        Dim lngCharCount As Int32
        ' The buffer starts as 255 spaces, and its length is the size handed to the API, so longer
        ' values are cut to fit.
        Dim builder As New StringBuilder(New String(" "c, 255))
        Try
            Dim s As String = ""
            ' The API writes a null-terminated value into builder, and the marshaller returns the
            ' text before the terminator; the returned count is not needed for that.
            lngCharCount = APIGetPrivateProfileString(sectionName, keyName, s, builder, builder.Length, filename)
            Return builder.ToString
        Catch ExceptionObject As Exception
            AddCedarINIProblem("ZZ-0161: ReadStringFromIniFile failed; " & ExceptionObject.Message)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Central point for recording messages, so that loading can go on and report every problem
    ''' found instead of stopping at the first one.
    ''' </summary>
    Private Sub AddCedarINIProblem(ByVal strText As String)
        mProblemsList.Add(strText)
    End Sub

    ''' <summary>
    ''' Nothing before ReadCedarINI3 runs, and empty when no INI file was found.
    ''' </summary>
    Public ReadOnly Property ActualCedarINI() As String
        Get
            Return mstrActualCedarINI
        End Get
    End Property

    ''' <summary>
    ''' Recomputed on each selection, so it describes the current entry only.
    ''' </summary>
    Public ReadOnly Property SelectedDahsIsRemote() As Boolean
        Get
            Return mblnSelectedDahsIsRemote
        End Get
    End Property

    ''' <summary>
    ''' Entries that failed validation are never in this collection, so choosing them by ID or site
    ''' fails later.
    ''' </summary>
    Public ReadOnly Property DahsEntries() As ReadOnlyCollection(Of ZZDahsIniEntry)
        Get
            Return mobjDahsEntries.AsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Set on the first call and never cleared, so even a failed read cannot be retried on the same
    ''' instance; a fresh instance is needed to read the INI file again.
    ''' </summary>
    Private mblnCedarInI_AlreadyCalled As Boolean

    ''' <summary>
    ''' Same as ReadCedarINI3, with interactive ADO connection strings.
    ''' </summary>
    Public Function ReadCedarINI(ByVal setCpuAffinity As AppCategoryForProcessorAffinityEnum) As Boolean
        Return ReadCedarINI3(setCpuAffinity, False, False)
    End Function

    ''' <summary>
    ''' Same as ReadCedarINI3, with ADO connection strings.
    ''' </summary>
    Public Function ReadCedarINI2(ByVal setCpuAffinity As AppCategoryForProcessorAffinityEnum, ByVal isNoninteractiveProcess As Boolean) As Boolean
        Return ReadCedarINI3(setCpuAffinity, isNoninteractiveProcess, False)
    End Function

    ''' <summary>
    ''' Returns True only when an INI file was found, every configured section was valid and at
    ''' least one entry exists. If any section is rejected, the valid entries still appear in
    ''' DahsEntries, but none is selected here and the result is False; a later ChooseDahs call can
    ''' still select one. All failures, including unexpected exceptions, come back as False with a
    ''' message in Problems.
    ''' </summary>
    Public Function ReadCedarINI3(ByVal setCpuAffinity As AppCategoryForProcessorAffinityEnum, ByVal isNoninteractiveProcess As Boolean, ByVal useDotNetConnectionStrings As Boolean) As Boolean
        Try
            ' The flag is checked and set before any other work, so a second call stops here
            ' without touching the state from the first call.
            If mblnCedarInI_AlreadyCalled Then
                AddCedarINIProblem("ZZ-0162: ReadCedarINI() has already been called")
                Return False
            End If
            mblnCedarInI_AlreadyCalled = True

            ' Cleared to "" so that ActualCedarINI is empty rather than Nothing when the search
            ' fails.
            mstrActualCedarINI = ""

            Dim strSystemDir As String

            Try
                ' When the variable is unset, the result is Nothing, and ReadCedarINI_FindINI then
                ' falls back to the application's base directory.
                strSystemDir = System.Environment.GetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER")
            Catch ExceptionObject As Exception
                strSystemDir = ""
            End Try

            Dim strINI As String
            ' Returns an empty string when no folder between the start and the root holds the
            ' file.
            strINI = ReadCedarINI_FindINI(strSystemDir)
            If String.IsNullOrEmpty(strINI) Then
                AddCedarINIProblem("ZZ-0163: Couldn't find " & cstrCedarIniFileName & " file in '" & strSystemDir & "' or parent folders")
                Return False
            End If

            ' This note is only informational, but it lands in the same list as the errors.
            AddCedarINIProblem("ZZ-0164: found INI file '" & strINI & "'")
            mstrActualCedarINI = strINI

            ' False here means at least one configured section was rejected; the valid entries are
            ' still added to the collections.
            If ReadCedarINI_LoadCedar5INI(strINI) Then
                If mobjDahsEntries.Count = 0 Then
                    AddCedarINIProblem("ZZ-0165: no DAHS entries found in '" & strINI & "'")
                    Return False
                End If

                ' Item 0 is the lowest valid DahsID, because entries are added in ascending loop
                ' order.
                Dim obj As ZZDahsIniEntry = mobjDahsEntries.Item(0)
                SetPathsForThisDahsToUse(obj.DahsID, isNoninteractiveProcess, useDotNetConnectionStrings)
                obj = Nothing
                ' Assigning to the function name sets the result without leaving, so folder
                ' creation below still runs.
                ReadCedarINI3 = True
            End If

            ' Works on the path fields of the selected entry only; when no entry was selected
            ' those fields are still Nothing, which VB compares equal to "", so nothing is
            ' created. Folders of other entries are never created here.
            ReadCedarINI_MakeSureFoldersExist()

        Catch ExceptionObject As Exception
            ' Only has an effect in debug builds; release builds go straight to recording the
            ' message.
            Debug.Assert(False)

            AddCedarINIProblem("ZZ-0166: Cannot read Ini file; " & ExceptionObject.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Example: starting at C:\A\B, it checks C:\A\B\Cedar5.INI, then C:\A\Cedar5.INI, then
    ''' C:\Cedar5.INI. Path.GetDirectoryName("C:\") returns Nothing, which ends the loop. The result
    ''' is the full path of the first match, or an empty string.
    ''' </summary>
    Private Function ReadCedarINI_FindINI(ByVal strPath As String) As String
        ' Search path for Cedar5.INI. Started at strPath.
        ' Search starts in the folder specified by parameter strPath. If the file isn't found,
        '  continue searching in one folder higher. Repeat until file is found or root
        '  folder is reached. Making the folder higher does not change the parameter strPath.

        Dim blnFound As Boolean
        Dim strINI As String = String.Empty

        ' A Nothing or missing start path is handled here: if it names a file, or a missing item
        ' whose parent folder exists, the search starts in that parent folder; otherwise it starts
        ' in the application's base directory.
        If Not Directory.Exists(strPath) Then
            If File.Exists(strPath) OrElse Directory.Exists(Path.GetDirectoryName(strPath)) Then
                strPath = Path.GetDirectoryName(strPath)
            Else
                strPath = AppDomain.CurrentDomain.BaseDirectory
            End If
        End If

        ' Stops on a match, or once the climb yields an empty or Nothing parent.
        Do While Not blnFound AndAlso Not String.IsNullOrEmpty(strPath)
            Dim strFileSpec As String = Path.Combine(strPath, cstrCedarIniFileName)
            If File.Exists(strFileSpec) Then
                blnFound = True
                strINI = strFileSpec
            Else
                ' strPath doesn't contain INI file; set strPath to its parent folder
                Try
                    Dim strParent As String = Path.GetDirectoryName(strPath)
                    ' A parent equal to the path itself means the search can climb no higher.
                    If String.Compare(strParent, strPath) = 0 Then
                        ' Found root folder, terminte
                        Exit Do
                    End If
                    strPath = strParent
                Catch ExceptionObject As Exception
                    ' Found root folder, terminte
                    Exit Do
                End Try
            End If
        Loop

        Return strINI
    End Function

    ''' <summary>
    ''' A section counts as configured only when its SiteID is non-blank, so gaps are allowed; for
    ''' example, Dahs1 and Dahs3 can exist without Dahs2. Each configured section is checked in full
    ''' and every fault is reported before the entry is accepted or rejected. Returns False if any
    ''' configured section was rejected, even when other sections were accepted.
    ''' </summary>
    Private Function ReadCedarINI_LoadCedar5INI(ByVal strINI As String) As Boolean
        ' Support up to 99 DAHSes
        Dim blnValid As Boolean = True

        For lngDahsID As Integer = 1 To 99
            Dim strConfigSection As String
            ' For example, lngDahsID 7 gives section "Dahs7".
            strConfigSection = Replace(cstrIniFileSection_DahsX, "|", CStr(lngDahsID))

            Dim strDahsSiteID As String
            ' SiteID is stored trimmed and upper-cased, which is what lets ChooseDahs4 use a
            ' binary comparison after upper-casing its own input.
            strDahsSiteID = ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SiteID).Trim.ToUpper
            If Not String.IsNullOrEmpty(strDahsSiteID) Then
                Dim blnRtn As Boolean = True
                '   strDahsSiteID contains a SiteID, which indicates that this Dahs is configured in the CedarINI.

                Dim TempObj As New ZZDahsIniEntry
                TempObj.SetSiteID(strDahsSiteID)
                TempObj.DahsID = lngDahsID

                ' A purely numeric site ID such as "123" rejects the entry, but the remaining keys
                ' are still read so that their problems get reported too.
                If IsNumeric(strDahsSiteID) Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0167", strINI, TempObj.DahsID.ToString, cstrIniFileItem_SiteID, "may not be a number"))
                    blnRtn = False

                End If

                TempObj.SetDahsComputerName(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_DahsComputerName).Trim)
                ' Only a blank DahsComputerName rejects the entry; the dash checks below add
                ' warnings and leave blnRtn unchanged.
                If Len(TempObj.DahsComputerName) = 0 Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0168", strINI, TempObj.DahsID.ToString, cstrIniFileItem_DahsComputerName, "may not be blank"))
                    blnRtn = False
                Else
                    ' InStr returns the 1-based position, and any non-zero position counts as True
                    ' here.
                    If InStr(TempObj.DahsComputerName, "—") Then
                        AddCedarINIProblem("ZZ-0169: '" & strINI & "', DAHS " & TempObj.DahsID & ": 'DahsComputerName' contains an em dash. This may be incorrect, and a hyphen may be correct.")

                    End If

                    If InStr(TempObj.DahsComputerName, "–") Then
                        AddCedarINIProblem("ZZ-0170: '" & strINI & "', DAHS " & TempObj.DahsID & ": 'DahsComputerName' contains an en dash. This may be incorrect, and a hyphen may be correct.")

                    End If

                End If

                Dim strTemp As String
                Dim arrEnableControls() As String

                strTemp = ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_DahsDescription).Trim
                TempObj.SetDahsDescription(strTemp)

                ' Rule shared by HDR, TraceEnabled and LogFlushEnabled: blank keeps True; a number
                ' maps through CBool, so "0" gives False and "2" gives True; any other text gives
                ' False only for "NO" in any case, so "FALSE" leaves the flag enabled.
                TempObj.SetHDREnabled(True)
                strTemp = ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_HDREnable).Trim
                If strTemp <> "" Then
                    If IsNumeric(strTemp) Then
                        TempObj.SetHDREnabled(CBool(strTemp))
                    Else
                        If StrComp(strTemp, "NO", CompareMethod.Text) = 0 Then TempObj.SetHDREnabled(False)
                        ' anything other than NO means enabled
                    End If
                End If

                ' Unknown stays when AutoOutputEnabled is blank.
                TempObj.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.Unknown)
                strTemp = ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_AutoOutputEnabled).Trim
                If Not String.IsNullOrEmpty(strTemp) Then

                    ' A numeric value only chooses Enabled or Disabled; on this path the timeout
                    ' is not set here.
                    If IsNumeric(strTemp) Then
                        ' 1 = legacy behavior = use with single DAS only
                        If CBool(strTemp) Then
                            TempObj.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.Enabled)
                        Else
                            TempObj.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.Disabled)
                        End If
                    Else

                        ' Example: "Auto-Primary,30" splits into "Auto-Primary" and "30". The
                        ' first item, upper-cased with hyphens and underscores removed, becomes
                        ' "AUTOPRIMARY", which selects AutoPrimaryDas, and the timeout becomes 30.
                        arrEnableControls = strTemp.Split(","c)
                        Debug.Assert(LBound(arrEnableControls) = 0)
                        Debug.Assert(UBound(arrEnableControls) >= 0)

                        ' Hyphens and underscores are dropped before matching, so "AUTO_DAHS_ID"
                        ' and "autodasid" both select AutoDahsID.
                        Select Case arrEnableControls(0).ToUpper.Replace("-", "").Replace("_", "")
                            Case "YES"
                                TempObj.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.Enabled)
                            Case "NO"
                                TempObj.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.Disabled)
                            Case "AUTOPRIMARY"
                                TempObj.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.AutoPrimaryDas)
                            Case "AUTOSECONDARY"
                                TempObj.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.AutoSecondaryDas)
                            Case "AUTODAHSID", "AUTODASID"
                                TempObj.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.AutoDahsID)
                            Case Else
                                AddCedarINIProblem("ZZ-0171: '" & strINI & "', DAHS " & TempObj.DahsID & ": 'AutoOutputEnabled' entry is not valid. Will assume 'YES'.")
                        End Select

                        'new to version 4.0 - can specify an optional timeout
                        TempObj.SetAutoOutputEnabledTimeout(60)
                        ' With no second item the timeout stays 60. A non-numeric second item is
                        ' reported as ZZ-0172 and 60 is kept, and a negative number such as -5 is
                        ' raised to 0.
                        If UBound(arrEnableControls) >= 1 Then
                            If IsNumeric(arrEnableControls(1)) Then
                                ' If CInt fails, for example on overflow, the setter call is
                                ' skipped and the 60 set above remains.
                                On Error Resume Next
                                TempObj.SetAutoOutputEnabledTimeout(CInt(arrEnableControls(1)))
                                On Error GoTo 0
                                If TempObj.AutoOutputEnabledTimeout < 0 Then TempObj.SetAutoOutputEnabledTimeout(0)
                            Else
                                AddCedarINIProblem("ZZ-0172: '" & strINI & "', DAHS " & TempObj.DahsID & ": 'AutoOutputEnabled' timeout is not valid. Will use " & TempObj.AutoOutputEnabledTimeout & ".")
                            End If
                        End If

                    End If
                End If

                ' Uses the same parsing rule as HDR: enabled unless the value is 0 or "NO".
                TempObj.SetExtraTraceMsgsEnabled(True)
                strTemp = ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_ExtraTraceMsgsEnabled).Trim
                If strTemp <> "" Then
                    If IsNumeric(strTemp) Then
                        TempObj.SetExtraTraceMsgsEnabled(CBool(strTemp))
                    Else
                        If StrComp(strTemp, "NO", CompareMethod.Text) = 0 Then TempObj.SetExtraTraceMsgsEnabled(False)
                        ' anything other than NO means enabled
                    End If
                End If

                ' Uses the same parsing rule as HDR: enabled unless the value is 0 or "NO".
                TempObj.SetLogFlushEnabled(True)
                strTemp = ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_LogFlushEnabled).Trim
                If strTemp <> "" Then
                    If IsNumeric(strTemp) Then
                        TempObj.SetLogFlushEnabled(CBool(strTemp))
                    Else
                        If StrComp(strTemp, "NO", CompareMethod.Text) = 0 Then TempObj.SetLogFlushEnabled(False)
                        ' anything other than NO means enabled
                    End If
                End If

                ' ReportsURL is optional and is stored without any check.
                TempObj.SetReportsURL(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_ReportsURL).Trim)

                ' A blank CedarDir rejects the entry, and SetPathsForThisDahsToUse derives the
                ' Temp and SecondaryBackup paths from it.
                TempObj.SetCedarDir(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_CedarDir).Trim)
                If TempObj.CedarDir = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0173", strINI, TempObj.DahsID.ToString, cstrIniFileItem_CedarDir))
                    blnRtn = False
                End If

                ' A blank LogsDir defaults to CedarDir plus "\Logs"; for example, CedarDir
                ' "D:\Cedar" gives "D:\Cedar\Logs".
                TempObj.SetCedarLogsDir(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_LogsDir).Trim)
                If TempObj.CedarLogsDir = "" Then
                    ' ZZ-0174 is reported only when LogsDir and CedarDir are both blank.
                    If TempObj.CedarDir = "" Then
                        AddCedarINIProblem(MakeINIErrorMsg("ZZ-0174", strINI, TempObj.DahsID.ToString, cstrIniFileItem_LogsDir))
                        blnRtn = False
                    Else
                        TempObj.SetCedarLogsDir(TempObj.CedarDir & "\" & cstrLogsDir)
                    End If
                End If

                ' A blank Alarms string rejects the entry; Config, Data, DataShortTerm and
                ' Realtime follow the same rule below.
                TempObj.SetSqlConnectionString_Alarms(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_Alarms_ADO).Trim)
                If TempObj.SqlConnectionString_Alarms = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0175", strINI, TempObj.DahsID.ToString, cstrIniFileItem_SQLConnectionString_Alarms_ADO))
                    blnRtn = False
                End If

                ' This fallback means the Noninteractive string is blank only when the interactive
                ' one is too.
                TempObj.SetSqlConnectionString_AlarmsNoninteractive(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_AlarmsNoninteractive_ADO).Trim)
                If TempObj.SqlConnectionString_AlarmsNoninteractive = "" Then
                    TempObj.SetSqlConnectionString_AlarmsNoninteractive(TempObj.SqlConnectionString_Alarms)
                End If

                TempObj.SetSqlConnectionString_Config(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_Config_ADO).Trim)
                If TempObj.SqlConnectionString_Config = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0176", strINI, TempObj.DahsID.ToString, cstrIniFileItem_SQLConnectionString_Config_ADO))
                    blnRtn = False
                End If

                TempObj.SetSqlConnectionString_ConfigNoninteractive(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_ConfigNoninteractive_ADO).Trim)
                If TempObj.SqlConnectionString_ConfigNoninteractive = "" Then
                    TempObj.SetSqlConnectionString_ConfigNoninteractive(TempObj.SqlConnectionString_Config)
                End If

                TempObj.SetSqlConnectionString_Data(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_Data_ADO).Trim)
                If TempObj.SqlConnectionString_Data = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0177", strINI, TempObj.DahsID.ToString, cstrIniFileItem_SQLConnectionString_Data_ADO))
                    blnRtn = False
                End If

                TempObj.SetSqlConnectionString_DataNoninteractive(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_DataNoninteractive_ADO).Trim)
                If TempObj.SqlConnectionString_DataNoninteractive = "" Then
                    TempObj.SetSqlConnectionString_DataNoninteractive(TempObj.SqlConnectionString_Data)
                End If

                TempObj.SetSqlConnectionString_DataShortTerm(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_DataShortTerm_ADO).Trim)
                If TempObj.SqlConnectionString_DataShortTerm = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0178", strINI, TempObj.DahsID.ToString, cstrIniFileItem_SQLConnectionString_DataShortTerm_ADO))
                    blnRtn = False
                End If

                TempObj.SetSqlConnectionString_DataShortTermNoninteractive(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_DataShortTermNoninteractive_ADO).Trim)
                If TempObj.SqlConnectionString_DataShortTermNoninteractive = "" Then
                    TempObj.SetSqlConnectionString_DataShortTermNoninteractive(TempObj.SqlConnectionString_DataShortTerm)
                End If

                TempObj.SetSqlConnectionString_Realtime(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_Realtime_ADO).Trim)
                If TempObj.SqlConnectionString_Realtime = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0179", strINI, TempObj.DahsID.ToString, cstrIniFileItem_SQLConnectionString_Realtime_ADO))
                    blnRtn = False
                End If

                TempObj.SetSqlConnectionString_RealtimeNoninteractive(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_RealtimeNoninteractive_ADO).Trim)
                If TempObj.SqlConnectionString_RealtimeNoninteractive = "" Then
                    TempObj.SetSqlConnectionString_RealtimeNoninteractive(TempObj.SqlConnectionString_Realtime)
                End If

                ' Start of .NET connection strings
                TempObj.SetSqlConnectionString_Alarms_DotNet(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_Alarms_DotNet).Trim)
                ' Each .NET string is derived from its ADO counterpart of the same kind; the
                ' Noninteractive ones come from the Noninteractive ADO strings, which have already
                ' fallen back to the interactive ones when blank.
                If TempObj.SqlConnectionString_Alarms_DotNet = "" Then
                    TempObj.SetSqlConnectionString_Alarms_DotNet(ConvertADOConnectionStringToDotNet(TempObj.SqlConnectionString_Alarms))
                End If

                TempObj.SetSqlConnectionString_AlarmsNoninteractive_DotNet(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_AlarmsNoninteractive_DotNet).Trim)
                If TempObj.SqlConnectionString_AlarmsNoninteractive_DotNet = "" Then
                    TempObj.SetSqlConnectionString_AlarmsNoninteractive_DotNet(ConvertADOConnectionStringToDotNet(TempObj.SqlConnectionString_AlarmsNoninteractive))
                End If

                TempObj.SetSqlConnectionString_Config_DotNet(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_Config_DotNet).Trim)
                If TempObj.SqlConnectionString_Config_DotNet = "" Then
                    TempObj.SetSqlConnectionString_Config_DotNet(ConvertADOConnectionStringToDotNet(TempObj.SqlConnectionString_Config))
                End If

                TempObj.SetSqlConnectionString_ConfigNoninteractive_DotNet(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_ConfigNoninteractive_DotNet).Trim)
                If TempObj.SqlConnectionString_ConfigNoninteractive_DotNet = "" Then
                    TempObj.SetSqlConnectionString_ConfigNoninteractive_DotNet(ConvertADOConnectionStringToDotNet(TempObj.SqlConnectionString_ConfigNoninteractive))
                End If

                TempObj.SetSqlConnectionString_Data_DotNet(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_Data_DotNet).Trim)
                If TempObj.SqlConnectionString_Data_DotNet = "" Then
                    TempObj.SetSqlConnectionString_Data_DotNet(ConvertADOConnectionStringToDotNet(TempObj.SqlConnectionString_Data))
                End If

                TempObj.SetSqlConnectionString_DataNoninteractive_DotNet(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_DataNoninteractive_DotNet).Trim)
                If TempObj.SqlConnectionString_DataNoninteractive_DotNet = "" Then
                    TempObj.SetSqlConnectionString_DataNoninteractive_DotNet(ConvertADOConnectionStringToDotNet(TempObj.SqlConnectionString_DataNoninteractive))
                End If

                TempObj.SetSqlConnectionString_DataShortTerm_DotNet(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_DataShortTerm_DotNet).Trim)
                If TempObj.SqlConnectionString_DataShortTerm_DotNet = "" Then
                    TempObj.SetSqlConnectionString_DataShortTerm_DotNet(ConvertADOConnectionStringToDotNet(TempObj.SqlConnectionString_DataShortTerm))
                End If

                TempObj.SetSqlConnectionString_DataShortTermNoninteractive_DotNet(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_DataShortTermNoninteractive_DotNet).Trim)
                If TempObj.SqlConnectionString_DataShortTermNoninteractive_DotNet = "" Then
                    TempObj.SetSqlConnectionString_DataShortTermNoninteractive_DotNet(ConvertADOConnectionStringToDotNet(TempObj.SqlConnectionString_DataShortTermNoninteractive))
                End If

                TempObj.SetSqlConnectionString_Realtime_DotNet(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_Realtime_DotNet).Trim)
                If TempObj.SqlConnectionString_Realtime_DotNet = "" Then
                    TempObj.SetSqlConnectionString_Realtime_DotNet(ConvertADOConnectionStringToDotNet(TempObj.SqlConnectionString_Realtime))
                End If

                TempObj.SetSqlConnectionString_RealtimeNoninteractive_DotNet(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_SQLConnectionString_RealtimeNoninteractive_DotNet).Trim)
                If TempObj.SqlConnectionString_RealtimeNoninteractive_DotNet = "" Then
                    TempObj.SetSqlConnectionString_RealtimeNoninteractive_DotNet(ConvertADOConnectionStringToDotNet(TempObj.SqlConnectionString_RealtimeNoninteractive))
                End If
                ' End of .NET connection strings

                TempObj.SetPrimaryBackupDir(ReadStringFromIniFile(strINI, strConfigSection, cstrIniFileItem_PrimaryBackupDir).Trim)
                ' Reported but not counted against the entry, because blnRtn is left unchanged.
                If String.IsNullOrEmpty(TempObj.PrimaryBackupDir) Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0180", strINI, TempObj.DahsID.ToString, cstrIniFileItem_PrimaryBackupDir))
                End If

                ' Reads the shared AffinityMasks section, so every entry ends up with the same
                ' mask values.
                LoadAffinityMasks(TempObj, strINI)

                ' Only accepted entries reach the two collections, which are added to together;
                ' DahsID is the loop counter, so the dictionary never receives a duplicate key.
                If blnRtn Then
                    mobjDahsEntries.Add(TempObj)
                    mobjDahsEntriesDict.Add(TempObj.DahsID, TempObj)
                Else
                    ' A rejected entry is dropped completely, so later selection by its ID or site
                    ' ID fails.
                    AddCedarINIProblem(String.Format("ZZ-0181: DAHS{0} in '{1}' can't be used because one or more entries are invalid", TempObj.DahsID, strINI))
                    blnValid = False
                End If

                TempObj = Nothing
            End If

        Next

        Return blnValid
    End Function


    ''' <summary>
    ''' Each of the five masks follows the same steps: a blank or non-numeric value leaves the
    ''' entry's mask unset, and a C-style hex prefix is rewritten to VB's "&amp;H" so that CInt can
    ''' parse it; for example, "0x1F" becomes "&amp;H1F", which gives 31.
    ''' </summary>
    Private Sub LoadAffinityMasks(ByVal objDahs As ZZDahsIniEntry, ByVal strINI As String)
        Dim strTemp As String

        strTemp = ReadStringFromIniFile(strINI, cstrIniFileSection_AffinityMasks, cstrIniFileItem_AffinityMask_IOS).Trim
        If strTemp <> "" Then
            strTemp = Replace(strTemp, "0x", "&H")
            If IsNumeric(strTemp) Then
                objDahs.SetAffinityMask_IOS(CInt(strTemp))
            End If
        End If

        strTemp = ReadStringFromIniFile(strINI, cstrIniFileSection_AffinityMasks, cstrIniFileItem_AffinityMask_DR).Trim
        If strTemp <> "" Then
            strTemp = Replace(strTemp, "0x", "&H")
            If IsNumeric(strTemp) Then
                objDahs.SetAffinityMask_DR(CInt(strTemp))
            End If
        End If

        strTemp = ReadStringFromIniFile(strINI, cstrIniFileSection_AffinityMasks, cstrIniFileItem_AffinityMask_DM).Trim
        If strTemp <> "" Then
            strTemp = Replace(strTemp, "0x", "&H")
            If IsNumeric(strTemp) Then
                objDahs.SetAffinityMask_DM(CInt(strTemp))
            End If
        End If

        strTemp = ReadStringFromIniFile(strINI, cstrIniFileSection_AffinityMasks, cstrIniFileItem_AffinityMask_RG).Trim
        If strTemp <> "" Then
            strTemp = Replace(strTemp, "0x", "&H")
            If IsNumeric(strTemp) Then
                objDahs.SetAffinityMask_RG(CInt(strTemp))
            End If
        End If

        strTemp = ReadStringFromIniFile(strINI, cstrIniFileSection_AffinityMasks, cstrIniFileItem_AffinityMask_DBE).Trim
        If strTemp <> "" Then
            strTemp = Replace(strTemp, "0x", "&H")
            If IsNumeric(strTemp) Then
                objDahs.SetAffinityMask_DBE(CInt(strTemp))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Example: ("ZZ-0173", "C:\Cedar\Cedar5.INI", "2", "CedarDir") gives "ZZ-0173:
    ''' 'C:\Cedar\Cedar5.INI', DAHS 2: missing or invalid value for 'CedarDir'"; a non-empty strMsg
    ''' is appended after "; ".
    ''' </summary>
    Private Function MakeINIErrorMsg(ByVal strLocationCode As String, ByVal strINI As String, ByVal strDahsID As String, ByVal strINIEntryName As String, Optional ByVal strMsg As String = "") As String

        If String.IsNullOrEmpty(strMsg) Then

            Return String.Format("{0}: '{1}', DAHS {2}: missing or invalid value for '{3}'", strLocationCode, strINI, strDahsID, strINIEntryName)

        Else
            Return String.Format("{0}: '{1}', DAHS {2}: missing or invalid value for '{3}'; {4}", strLocationCode, strINI, strDahsID, strINIEntryName, strMsg)

        End If

    End Function

    ''' <summary>
    ''' Selects by DahsID with interactive ADO strings; 0 means the first, lowest-numbered entry.
    ''' </summary>
    Public Function ChooseDahs(ByVal lngDahsID As Integer) As Boolean
        Return ChooseDahs3(lngDahsID, False, False)
    End Function

    ''' <summary>
    ''' Selects by DahsID with ADO strings; 0 means the first entry.
    ''' </summary>
    Public Function ChooseDahs2(ByVal lngDahsID As Integer, ByVal isNoninteractiveProcess As Boolean) As Boolean
        Return ChooseDahs3(lngDahsID, isNoninteractiveProcess, False)
    End Function

    ''' <summary>
    ''' Returns True after the selected entry's values are copied into the active fields. An ID that
    ''' is not among the loaded entries makes the dictionary lookup throw before any field is
    ''' assigned, so the earlier selection stays intact, and the function returns False with no
    ''' message in Problems.
    ''' </summary>
    Public Function ChooseDahs3(ByVal lngDahsID As Integer, ByVal isNoninteractiveProcess As Boolean, ByVal useDotNetConnectionStrings As Boolean) As Boolean
        ' Any runtime error jumps to the end, leaving the return value at its default of False.
        On Error GoTo EarlyExit

        If lngDahsID = 0 Then
            ' Only the first element is taken; with no entries, lngDahsID stays 0.
            For Each objTemp As ZZDahsIniEntry In DahsEntries
                lngDahsID = objTemp.DahsID
                Exit For        ' just retrieve first entry
            Next
            If lngDahsID = 0 Then
                Debug.Assert(False)
                AddCedarINIProblem("ZZ-0182: no DAHS is defined")
                Return False
            End If
        End If

        SetPathsForThisDahsToUse(lngDahsID, isNoninteractiveProcess, useDotNetConnectionStrings)

        ' Setting the function name here is the only path that yields True.
        ChooseDahs3 = True


EarlyExit:
    End Function

    ''' <summary>
    ''' Selects by site ID. Blank or Nothing input selects the first entry. Otherwise the input is
    ''' trimmed, upper-cased and cut to 10 characters, and the lowest DahsID with exactly that
    ''' SiteID wins; for example, with Dahs2 and Dahs5 both "ABC", input " abc " becomes "ABC" and
    ''' selects 2. As in ChooseDahs3, errors return False.
    ''' </summary>
    Public Function ChooseDahs4(ByVal strSiteID As String, ByVal isNoninteractiveProcess As Boolean, ByVal useDotNetConnectionStrings As Boolean) As Boolean
        On Error GoTo EarlyExit

        Dim lngDahsID As Integer

        ' Nothing becomes "", so it takes the blank-input branch below.
        If strSiteID Is Nothing Then strSiteID = ""
        strSiteID = Left(Trim(UCase(strSiteID)), clngSiteIDMaxLength)
        If Len(strSiteID) = 0 Then
            For Each objTemp As ZZDahsIniEntry In DahsEntries
                lngDahsID = objTemp.DahsID
                Exit For        ' just retrieve first entry
            Next
            If lngDahsID = 0 Then
                Debug.Assert(False)
                AddCedarINIProblem("ZZ-0183: no DAHS is defined")
                Return False
            End If
        End If

        ' Reached with 0 only when a site ID was given; the blank-input branch has either set an
        ' ID or already returned.
        If lngDahsID = 0 Then
            For Each objTemp As ZZDahsIniEntry In DahsEntries
                ' A binary comparison is enough here, because both sides are upper case.
                If StrComp(objTemp.SiteID, strSiteID) = 0 Then
                    ' Keeps the smallest matching DahsID, so several DAHSes can share a site ID.
                    If lngDahsID = 0 Or objTemp.DahsID < lngDahsID Then
                        lngDahsID = objTemp.DahsID
                    End If
                End If
            Next
            If lngDahsID = 0 Then
                Debug.Assert(False)
                AddCedarINIProblem("ZZ-0184: no DAHS is defined for site ID '" & strSiteID & "'")
                Return False
            End If
        End If

        SetPathsForThisDahsToUse(lngDahsID, isNoninteractiveProcess, useDotNetConnectionStrings)

        ChooseDahs4 = True


EarlyExit:
    End Function


    ''' <summary>
    ''' Builds a separate instance that holds only the first entry whose SiteID matches, ignoring
    ''' case, with no trimming or truncation of strSiteID, and selects that entry in the new
    ''' instance. newInstance is always assigned, even on failure, and every message goes to
    ''' newInstance's Problems, not to this instance's.
    ''' </summary>
    Public Function ChooseDahs4GetNewInstanceWithSingleDahsInfo(ByVal strSiteID As String, ByVal isNoninteractiveProcess As Boolean, ByVal useDotNetConnectionStrings As Boolean, ByRef newInstance As ZZDahsIniMain) As Boolean

        Dim blnRtn As Boolean = False
        newInstance = New ZZDahsIniMain()
        ' Copied so that the new instance can derive its system folder from the INI location when
        ' the environment variable is unset.
        newInstance.mstrActualCedarINI = Me.mstrActualCedarINI

        For Each obj As ZZDahsIniEntry In mobjDahsEntries
            If String.Compare(obj.SiteID, strSiteID, True) = 0 Then ' full match 
                newInstance.mobjDahsEntries.Add(obj)
                newInstance.mobjDahsEntriesDict.Add(obj.DahsID, obj)
                ' The new instance's selection result becomes this method's result.
                If Not newInstance.ChooseDahs3(obj.DahsID, isNoninteractiveProcess, useDotNetConnectionStrings) Then Return False
                Return True
            End If
        Next
        newInstance.AddCedarINIProblem(String.Format("ZZ-0185: Did not find DahsIniEntry for SiteID '{0}'", strSiteID))

        Return False


    End Function
    ''' <summary>
    ''' Copies one loaded entry into the active fields that the public properties return. Item
    ''' throws when lngDahsID was never loaded, and callers rely on catching that error; since the
    ''' lookup comes first, no field has changed by then.
    ''' </summary>
    Private Sub SetPathsForThisDahsToUse(ByVal lngDahsID As Integer, ByVal isNoninteractiveProcess As Boolean, ByVal useDotNetConnectionStrings As Boolean)
        Dim objDahs As ZZDahsIniEntry

        objDahs = mobjDahsEntriesDict.Item(lngDahsID)

        mlngDahsID = objDahs.DahsID
        mstrSiteID = objDahs.SiteID
        mstrDahsComputerName = objDahs.DahsComputerName
        ' The comparison ignores case, so a DahsComputerName of "dahs-01" on a machine named
        ' "DAHS-01" counts as local.
        mblnSelectedDahsIsRemote = (StrComp(objDahs.DahsComputerName, My.Computer.Name, CompareMethod.Text) <> 0)
        mstrDahsDescription = objDahs.DahsDescription

        mblnHDREnabled = objDahs.HDREnabled

        mblnAutoOutputEnabled = objDahs.AutoOutputEnabled
        mlngAutoOutputEnabledComplete = objDahs.AutoOutputEnabledComplete
        mlngAutoOutputEnabledTimeout = objDahs.AutoOutputEnabledTimeout
        mblnExtraTraceMsgsEnabled = objDahs.ExtraTraceMsgsEnabled
        mblnLogFlushEnabled = objDahs.LogFlushEnabled
        mstrReportsURL = objDahs.ReportsURL

        ' The trailing backslash is removed so that the "\Temp" and "\SecondaryBackup" suffixes
        ' below get a single separator; for example, "D:\Cedar\" gives "D:\Cedar\Temp".
        mstrCedarDir = StripTrailingBackslash(objDahs.CedarDir)
        ' Read from the environment again, not from the INI, so it is the same for every DAHS.
        ' When the variable is not set, the folder where the INI was found is used.
        mstrCedarSystemDir = System.Environment.GetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER")
        ' The folder that holds the INI file is used only when the environment variable is unset
        ' or empty.
        If String.IsNullOrEmpty(mstrCedarSystemDir) Then mstrCedarSystemDir = Path.GetDirectoryName(mstrActualCedarINI)
        mstrLogsDir = StripTrailingBackslash(objDahs.CedarLogsDir)
        mstrMailLogsDir = mstrLogsDir & "\MailLogs"
        mstrPrimaryBackupDir = StripTrailingBackslash(objDahs.PrimaryBackupDir)
        mstrSecondaryBackupDir = mstrCedarDir & "\SecondaryBackup"
        ' This is empty only when both the environment variable and the INI path gave nothing.
        If String.IsNullOrEmpty(mstrCedarSystemDir) Then
            mstrCustomReportTemplatesDir = ""
        Else
            mstrCustomReportTemplatesDir = mstrCedarSystemDir & "\" & cstrCustomReportTemplatesDir
        End If
        mstrTempDir = mstrCedarDir & "\Temp"
        ' When CedarDir\Temp does not exist, the system temp folder is used instead, so the later
        ' folder-creation step never creates CedarDir\Temp itself.
        If Not Directory.Exists(mstrTempDir) Then
            mstrTempDir = StripTrailingBackslash(Path.GetTempPath())
        End If

        ' The two flags pick one of four stored sets; for example, noninteractive with .NET
        ' selects the *Noninteractive_DotNet strings.
        If Not useDotNetConnectionStrings Then

            ' use ADO connection strings
            If isNoninteractiveProcess Then
                ' use Noninteractive ADO connection strings
                mstrSqlAlarms = objDahs.SqlConnectionString_AlarmsNoninteractive
                mstrSqlConfig = objDahs.SqlConnectionString_ConfigNoninteractive
                mstrSqlData = objDahs.SqlConnectionString_DataNoninteractive
                mstrSqlDataShortTerm = objDahs.SqlConnectionString_DataShortTermNoninteractive
                mstrSqlRealtime = objDahs.SqlConnectionString_RealtimeNoninteractive

            Else
                ' use Interactive ADO connection strings
                mstrSqlAlarms = objDahs.SqlConnectionString_Alarms
                mstrSqlConfig = objDahs.SqlConnectionString_Config
                mstrSqlData = objDahs.SqlConnectionString_Data
                mstrSqlDataShortTerm = objDahs.SqlConnectionString_DataShortTerm
                mstrSqlRealtime = objDahs.SqlConnectionString_Realtime

            End If

        Else
            ' use .NET connection strings
            If isNoninteractiveProcess Then
                ' use Noninteractive .NET connection strings
                mstrSqlAlarms = objDahs.SqlConnectionString_AlarmsNoninteractive_DotNet
                mstrSqlConfig = objDahs.SqlConnectionString_ConfigNoninteractive_DotNet
                mstrSqlData = objDahs.SqlConnectionString_DataNoninteractive_DotNet
                mstrSqlDataShortTerm = objDahs.SqlConnectionString_DataShortTermNoninteractive_DotNet
                mstrSqlRealtime = objDahs.SqlConnectionString_RealtimeNoninteractive_DotNet

            Else
                ' use Interactive .NET connection strings
                mstrSqlAlarms = objDahs.SqlConnectionString_Alarms_DotNet
                mstrSqlConfig = objDahs.SqlConnectionString_Config_DotNet
                mstrSqlData = objDahs.SqlConnectionString_Data_DotNet
                mstrSqlDataShortTerm = objDahs.SqlConnectionString_DataShortTerm_DotNet
                mstrSqlRealtime = objDahs.SqlConnectionString_Realtime_DotNet

            End If

        End If

    End Sub

    ''' <summary>
    ''' Called only from ReadCedarINI3, so folders for an entry chosen later through ChooseDahs are
    ''' not created here. An empty path is skipped. Each failed creation is recorded as ZZ-0186, and
    ''' execution moves on to the next folder.
    ''' </summary>
    Private Sub ReadCedarINI_MakeSureFoldersExist()

        On Error GoTo LocFail

        If Not Directory.Exists(mstrCedarDir) And mstrCedarDir <> "" Then Directory.CreateDirectory(mstrCedarDir)
        If Not Directory.Exists(mstrCedarSystemDir) And mstrCedarSystemDir <> "" Then Directory.CreateDirectory(mstrCedarSystemDir)
        If Not Directory.Exists(mstrLogsDir) And mstrLogsDir <> "" Then Directory.CreateDirectory(mstrLogsDir)
        If Not Directory.Exists(mstrMailLogsDir) And mstrMailLogsDir <> "" Then Directory.CreateDirectory(mstrMailLogsDir)
        If Not Directory.Exists(mstrCustomReportTemplatesDir) And mstrCustomReportTemplatesDir <> "" Then Directory.CreateDirectory(mstrCustomReportTemplatesDir)
        ' secondary backup is defined in code, not in the INI file
        If mstrSecondaryBackupDir <> "" Then
            If Not Directory.Exists(mstrSecondaryBackupDir) And mstrSecondaryBackupDir <> "" Then Directory.CreateDirectory(mstrSecondaryBackupDir)
        End If
        If Not Directory.Exists(mstrTempDir) And mstrTempDir <> "" Then Directory.CreateDirectory(mstrTempDir)

' Normal flow reaches this label and leaves here, so it never falls into the error handler below.
ExitHere:
        Exit Sub

LocFail:
        Debug.Assert(False)
        AddCedarINIProblem("ZZ-0186: " & Err.Number & ", " & Err.Description)
        ' Continues with the statement after the one that failed, so a single bad path does not
        ' stop the remaining folders from being created.
        Resume Next

    End Sub

    ''' <summary>
    ''' Removes at most one trailing backslash: "C:\A\" gives "C:\A", and "C:\" gives "C:". Nothing
    ''' passes through unchanged.
    ''' </summary>
    Friend Function StripTrailingBackslash(ByVal strPath As String) As String
        If Right(strPath, 1) = "\" Then strPath = Left(strPath, Len(strPath) - 1)
        Return strPath
    End Function

    ''' <summary>
    ''' Removes the Provider and DataTypeCompatibility items, in that order, and trims the result;
    ''' for example, "Provider=X;Data Source=srv" gives "Data Source=srv".
    ''' </summary>
    Private Function ConvertADOConnectionStringToDotNet(ByVal strConnection As String) As String

        Dim strTemp As String

        strTemp = strConnection
        strTemp = ConvertADOConnectionStringToDotNet_RemoveOneItem(strTemp, "Provider")
        strTemp = ConvertADOConnectionStringToDotNet_RemoveOneItem(strTemp, "DataTypeCompatibility")
        Return Trim(strTemp)

    End Function

    ''' <summary>
    ''' Finds the first case-insensitive occurrence of the item name and removes from that position
    ''' up to and including the next ";". If no ";" follows, everything from the match to the end is
    ''' dropped; for example, removing Provider from "Data Source=srv;Provider=X" leaves "Data
    ''' Source=srv;". Input without the name is returned unchanged.
    ''' </summary>
    Private Function ConvertADOConnectionStringToDotNet_RemoveOneItem(ByVal strConnection As String, ByVal strItemToStrip As String) As String

        Dim strRtn As String
        Dim lngPos1 As Integer
        Dim lngPos2 As Integer

        strRtn = strConnection
        ' InStr is 1-based and returns 0 when nothing is found.
        lngPos1 = InStr(1, strConnection, strItemToStrip, CompareMethod.Text)
        If lngPos1 <> 0 Then
            strRtn = Left(strConnection, lngPos1 - 1)
            ' The search for ";" starts one character past the match, so it finds the separator
            ' that ends this item.
            lngPos2 = InStr(lngPos1 + 1, strConnection, ";", CompareMethod.Text)
            If lngPos2 <> 0 Then strRtn = strRtn & Mid(strConnection, lngPos2 + 1)
        End If

        Return strRtn

    End Function

    ''' <summary>
    ''' Stays 0 until an entry has been selected.
    ''' </summary>
    Public ReadOnly Property DahsID() As Integer
        Get
            Return mlngDahsID
        End Get
    End Property

    Public ReadOnly Property SiteID() As String
        Get
            Return mstrSiteID
        End Get
    End Property


    Public ReadOnly Property DahsComputerName() As String
        Get
            Return mstrDahsComputerName
        End Get
    End Property

    Public ReadOnly Property DahsDescription() As String
        Get
            Return mstrDahsDescription
        End Get
    End Property

    ''' <summary>
    ''' Set once in the constructor; it does not change with the selected entry.
    ''' </summary>
    Public ReadOnly Property LocalComputerName() As String
        Get
            Return mstrLocalComputerName
        End Get
    End Property


    Public ReadOnly Property HDREnabled() As Boolean
        Get
            Return mblnHDREnabled
        End Get
    End Property


    Public ReadOnly Property AutoOutputEnabled() As Boolean
        Get
            Return mblnAutoOutputEnabled
        End Get
    End Property

    Public ReadOnly Property AutoOutputEnabledComplete() As AutoOutputEnabledCompleteEnum
        Get
            Return mlngAutoOutputEnabledComplete
        End Get
    End Property

    Public ReadOnly Property AutoOutputEnabledTimeout() As Integer
        Get
            Return mlngAutoOutputEnabledTimeout
        End Get
    End Property

    Public ReadOnly Property ExtraTraceMsgsEnabled() As Boolean
        Get
            Return mblnExtraTraceMsgsEnabled
        End Get
    End Property


    Public ReadOnly Property LogFlushEnabled() As Boolean
        Get
            Return mblnLogFlushEnabled
        End Get
    End Property


    Public ReadOnly Property ReportsURL() As String
        Get
            Return mstrReportsURL
        End Get
    End Property


    Public ReadOnly Property CedarDir() As String
        Get
            Return mstrCedarDir
        End Get
    End Property

    ''' <summary>
    ''' Comes from the environment variable, or else from the INI file's folder, so it is the same
    ''' whichever entry is selected.
    ''' </summary>
    Public ReadOnly Property CedarSystemDir() As String
        Get
            Return mstrCedarSystemDir
        End Get
    End Property


    ''' <summary>
    ''' Either the entry's LogsDir or CedarDir plus "\Logs", without a trailing backslash.
    ''' </summary>
    Public ReadOnly Property CedarLogsDir() As String
        Get
            Return mstrLogsDir
        End Get
    End Property

    Public ReadOnly Property CedarMailLogsDir() As String
        Get
            Return mstrMailLogsDir
        End Get
    End Property

    Public ReadOnly Property CedarCustomReportTemplatesDir() As String
        Get
            Return mstrCustomReportTemplatesDir
        End Get
    End Property

    Public ReadOnly Property PrimaryBackupDir() As String
        Get
            Return mstrPrimaryBackupDir
        End Get
    End Property

    Public ReadOnly Property SecondaryBackupDir() As String
        Get
            Return mstrSecondaryBackupDir
        End Get
    End Property


    ''' <summary>
    ''' Either CedarDir plus "\Temp" when that folder exists, or the system temp path.
    ''' </summary>
    Public ReadOnly Property TempDir() As String
        Get
            Return mstrTempDir
        End Get
    End Property


    ''' <summary>
    ''' This and the four properties below return whichever connection-string set the last selection
    ''' chose: ADO or .NET, interactive or Noninteractive.
    ''' </summary>
    Public ReadOnly Property SqlConnectionString_Alarms() As String
        Get
            Return mstrSqlAlarms
        End Get
    End Property

    Public ReadOnly Property SqlConnectionString_Config() As String
        Get
            Return mstrSqlConfig
        End Get
    End Property

    Public ReadOnly Property SqlConnectionString_Data() As String
        Get
            Return mstrSqlData
        End Get
    End Property

    Public ReadOnly Property SqlConnectionString_DataShortTerm() As String
        Get
            Return mstrSqlDataShortTerm
        End Get
    End Property

    Public ReadOnly Property SqlConnectionString_Realtime() As String
        Get
            Return mstrSqlRealtime
        End Get
    End Property

    ''' <summary>
    ''' Returns one "Name=value" line per property in a fixed order, for diagnostics. Boolean values
    ''' appear as True or False, the enum value appears as its number, and connection strings appear
    ''' exactly as stored.
    ''' </summary>
    Public Function GetInfoArray() As List(Of String)
        Dim arrInfo As List(Of String) = New List(Of String)()

        arrInfo.Add("ActualCedarINI=" & ActualCedarINI)
        arrInfo.Add("DahsEntries.Count=" & DahsEntries.Count)
        arrInfo.Add("DahsID=" & DahsID)
        arrInfo.Add("SiteID=" & SiteID)
        arrInfo.Add("DahsComputerName=" & DahsComputerName)
        arrInfo.Add("DahsDescription=" & DahsDescription)
        arrInfo.Add("LocalComputerName=" & LocalComputerName)
        arrInfo.Add("HDREnabled=" & HDREnabled)
        arrInfo.Add("AutoOutputEnabled=" & AutoOutputEnabled)
        arrInfo.Add("AutoOutputEnabledComplete=" & AutoOutputEnabledComplete)
        arrInfo.Add("AutoOutputEnabledTimeout=" & AutoOutputEnabledTimeout)
        arrInfo.Add("ExtraTraceMsgsEnabled=" & ExtraTraceMsgsEnabled)
        arrInfo.Add("LogFlushEnabled=" & LogFlushEnabled)
        arrInfo.Add("CedarDir=" & CedarDir)
        arrInfo.Add("CedarSystemDir=" & CedarSystemDir)
        arrInfo.Add("CedarLogsDir=" & CedarLogsDir)
        arrInfo.Add("CedarCustomReportTemplatesDir=" & CedarCustomReportTemplatesDir)
        arrInfo.Add("PrimaryBackupDir=" & PrimaryBackupDir)
        arrInfo.Add("SecondaryBackupDir=" & SecondaryBackupDir)
        arrInfo.Add("TempDir=" & TempDir)
        arrInfo.Add("SqlConnectionString_Alarms=" & SqlConnectionString_Alarms)
        arrInfo.Add("SqlConnectionString_Config=" & SqlConnectionString_Config)
        arrInfo.Add("SqlConnectionString_Data=" & SqlConnectionString_Data)
        arrInfo.Add("SqlConnectionString_DataShortTerm=" & SqlConnectionString_DataShortTerm)
        arrInfo.Add("SqlConnectionString_Realtime=" & SqlConnectionString_Realtime)
        arrInfo.Add("ReportsURL=" & ReportsURL)

        Return arrInfo
    End Function

End Class
