' Locates Cedar5.INI by walking up from the folder named in the CEDAR5_SYSTEM_FOLDER environment
' variable, or from the application folder when that variable is unusable. It then reads sections
' Dahs1 to Dahs99 into ZZDahsIniEntry objects and keeps only the sections whose required values
' pass validation. Selecting one kept entry copies its values into this object's fields, picks one
' of four sets of SQL connection strings and derives the logs, mail-logs, template, backup and
' temp folders. ReadCedarINI3, or one of its two shorter forms, fills the entries once per
' instance; the ChooseDahs methods can then change the selection. Most failures are not thrown but
' collected as text, together with informational notes, in the list exposed by Problems.
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Collections.ObjectModel

''' <summary>
''' Loads the DAHS sections of Cedar5.INI, keeps the valid ones, and exposes the settings of one
''' selected entry. The selected entry's working folders are created. Late-bound callers create
''' it as "C5Strings.DahsIniMain".
''' </summary>
<ProgId("C5Strings.DahsIniMain")>
Public Class ZZDahsIniMain


    ''' <summary>
    ''' Reads one key through the Windows profile API. The StringBuilder is the output buffer and
    ''' nSize tells the API how many characters it may write, so values longer than the buffer come
    ''' back cut short.
    ''' </summary>
    Private Declare Auto Function APIGetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileString" _
        (ByVal lpSectionName As String, _
         ByVal lpKeyName As String, _
         ByVal lpDefault As String, _
         ByVal lpReturnedString As System.Text.StringBuilder, _
            ByVal nSize As Int32, _
         ByVal lpFileName As String) As Int32

    ''' <summary>
    ''' Used only to shorten the caller's site ID in ChooseDahs4 before comparing; values read from
    ''' the INI are not shortened here.
    ''' </summary>
    Private Const clngSiteIDMaxLength As Integer = 10 'SiteID may be up to 10 characters
    Private Const cstrCedarIniFileName As String = "Cedar5.INI"

    ''' <summary>
    ''' The bar is replaced with the section number, so DAHS 7 is read from section [Dahs7] and DAHS
    ''' 12 from [Dahs12].
    ''' </summary>
    Private Const cstrIniFileSection_DahsX As String = "Dahs|"
    Private Const cstrIniFileItem_SiteID As String = "SiteID"
    '
    Private Const cstrIniFileItem_DahsComputerName As String = "DahsComputerName"
    Private Const cstrIniFileItem_DahsDescription As String = "DahsDescription"
    '
    Private Const cstrIniFileItem_HDREnable As String = "HDR"
    ''' <summary>
    ''' AutoOutputEnabled takes either a number or a word with an optional timeout after a comma,
    ''' such as AutoPrimary,30; the parsing is in ReadCedarINI_LoadCedar5INI.
    ''' </summary>
    Private Const cstrIniFileItem_AutoOutputEnabled As String = "AutoOutputEnabled"
    Private Const cstrIniFileItem_ExtraTraceMsgsEnabled As String = "TraceEnabled"
    Private Const cstrIniFileItem_LogFlushEnabled As String = "LogFlushEnabled"
    '
    Private Const cstrIniFileItem_ReportsURL As String = "ReportsURL"
    '
    Private Const cstrIniFileItem_SQLConnectionString_Alarms_ADO As String = "SQLAlarms"
    ''' <summary>
    ''' These are the keys for the five ADO connection strings. The plain keys are required, while
    ''' each Noninteractive key is optional and falls back to its plain counterpart of the same
    ''' kind.
    ''' </summary>
    Private Const cstrIniFileItem_SQLConnectionString_Config_ADO As String = "SQLConfig"
    Private Const cstrIniFileItem_SQLConnectionString_Data_ADO As String = "SQLData"
    Private Const cstrIniFileItem_SQLConnectionString_DataShortTerm_ADO As String = "SQLDataShortTerm"
    Private Const cstrIniFileItem_SQLConnectionString_Realtime_ADO As String = "SQLRealtime"
    Private Const cstrIniFileItem_SQLConnectionString_AlarmsNoninteractive_ADO As String = "SQLAlarmsNoninteractive"
    Private Const cstrIniFileItem_SQLConnectionString_ConfigNoninteractive_ADO As String = "SQLConfigNoninteractive"
    Private Const cstrIniFileItem_SQLConnectionString_DataNoninteractive_ADO As String = "SQLDataNoninteractive"
    Private Const cstrIniFileItem_SQLConnectionString_DataShortTermNoninteractive_ADO As String = "SQLDataShortTermNoninteractive"
    Private Const cstrIniFileItem_SQLConnectionString_RealtimeNoninteractive_ADO As String = "SQLRealtimeNoninteractive"
    '
    Private Const cstrIniFileItem_SQLConnectionString_Alarms_DotNet As String = "SQLAlarms.NET"
    ''' <summary>
    ''' The .NET keys are all optional. A blank one is derived from the ADO string of the same kind
    ''' by removing its Provider and DataTypeCompatibility items.
    ''' </summary>
    Private Const cstrIniFileItem_SQLConnectionString_Config_DotNet As String = "SQLConfig.NET"
    Private Const cstrIniFileItem_SQLConnectionString_Data_DotNet As String = "SQLData.NET"
    Private Const cstrIniFileItem_SQLConnectionString_DataShortTerm_DotNet As String = "SQLDataShortTerm.NET"
    Private Const cstrIniFileItem_SQLConnectionString_Realtime_DotNet As String = "SQLRealtime.NET"
    Private Const cstrIniFileItem_SQLConnectionString_AlarmsNoninteractive_DotNet As String = "SQLAlarmsNoninteractive.NET"
    Private Const cstrIniFileItem_SQLConnectionString_ConfigNoninteractive_DotNet As String = "SQLConfigNoninteractive.NET"
    Private Const cstrIniFileItem_SQLConnectionString_DataNoninteractive_DotNet As String = "SQLDataNoninteractive.NET"
    Private Const cstrIniFileItem_SQLConnectionString_DataShortTermNoninteractive_DotNet As String = "SQLDataShortTermNoninteractive.NET"
    Private Const cstrIniFileItem_SQLConnectionString_RealtimeNoninteractive_DotNet As String = "SQLRealtimeNoninteractive.NET"
    '
    Private Const cstrIniFileItem_PrimaryBackupDir As String = "BackupDir"
    ''' <summary>
    ''' CedarDir is required, LogsDir defaults to CedarDir\Logs, and a blank BackupDir is only
    ''' reported; it does not disqualify a section.
    ''' </summary>
    Private Const cstrIniFileItem_CedarDir As String = "CedarDir"
    Private Const cstrIniFileItem_LogsDir As String = "LogsDir"

    ''' <summary>
    ''' Affinity masks come from this one shared section rather than from each Dahs section, so
    ''' every entry receives the same values.
    ''' </summary>
    Private Const cstrIniFileSection_AffinityMasks As String = "AffinityMasks"
    Private Const cstrIniFileItem_AffinityMask_IOS As String = "IOS"
    Private Const cstrIniFileItem_AffinityMask_DR As String = "DR"
    Private Const cstrIniFileItem_AffinityMask_DM As String = "DM"
    Private Const cstrIniFileItem_AffinityMask_RG As String = "RG"
    Private Const cstrIniFileItem_AffinityMask_DBE As String = "DBE"

    Private Const cstrSystemDir As String = "System"
    Private Const cstrTempDir As String = "Temp"

    Private Const cstrLogsDir As String = "Logs"
    '
    Private Const cstrSecondaryBackupDir As String = "SecondaryBackup"
    ''' <summary>
    ''' Custom report templates go under the system folder, while SecondaryBackup and Temp go under
    ''' CedarDir; the folders are joined in SetPathsForThisDahsToUse.
    ''' </summary>
    Private Const cstrCustomReportTemplatesDir As String = "CustomReportTemplates"

    ''' <summary>
    ''' Collects both error and informational messages, each prefixed with a ZZ code. Messages are
    ''' only ever added here, never removed.
    ''' </summary>
    Private mProblemsList As List(Of String)
    ''' <summary>
    ''' Set only when the INI is found. It is also the fallback source of CedarSystemDir.
    ''' </summary>
    Private mstrActualCedarINI As String 'full TXT filename
    ''' <summary>
    ''' True when the selected entry's DahsComputerName differs, ignoring case, from this machine's
    ''' name at the moment of selection.
    ''' </summary>
    Private mblnSelectedDahsIsRemote As Boolean
    ''' <summary>
    ''' The list and the dictionary hold the same entry objects. The list keeps ascending DahsID
    ''' order for first-entry defaults and enumeration; the dictionary is the lookup used when an
    ''' entry is selected.
    ''' </summary>
    Private mobjDahsEntries As List(Of ZZDahsIniEntry)
    Private mobjDahsEntriesDict As Dictionary(Of Integer, ZZDahsIniEntry)
    'selected DAHS info:
    Private mlngDahsID As Integer
    Private mstrSiteID As String
    Private mstrDahsDescription As String
    Private mstrDahsComputerName As String
    ''' <summary>
    ''' Captured once at construction. The remote check in SetPathsForThisDahsToUse reads
    ''' My.Computer.Name again instead of using this field.
    ''' </summary>
    Private mstrLocalComputerName As String

    Private mblnHDREnabled As Boolean
    Private mblnAutoOutputEnabled As Boolean
    ''' <summary>
    ''' Holds the parsed form of the AutoOutputEnabled setting: Unknown, Enabled, Disabled, or one
    ''' of the Auto choices read from text.
    ''' </summary>
    Private mlngAutoOutputEnabledComplete As AutoOutputEnabledCompleteEnum
    ''' <summary>
    ''' Copied from the selected entry. The loader sets it to 60 only when AutoOutputEnabled holds
    ''' text, and never leaves it below 0 in that case.
    ''' </summary>
    Private mlngAutoOutputEnabledTimeout As Integer
    Private mblnExtraTraceMsgsEnabled As Boolean
    Private mblnLogFlushEnabled As Boolean
    '
    Private mstrReportsURL As String
    '
    Private mstrCedarDir As String
    ''' <summary>
    ''' This one is not passed through StripTrailingBackslash, unlike CedarDir and the logs folder.
    ''' It comes from the environment or from the INI's folder.
    ''' </summary>
    Private mstrCedarSystemDir As String
    Private mstrLogsDir As String
    ''' <summary>
    ''' Once a DAHS is selected, this is always the logs folder plus \MailLogs.
    ''' </summary>
    Private mstrMailLogsDir As String
    Private mstrCustomReportTemplatesDir As String

    Private mstrPrimaryBackupDir As String
    Private mstrSecondaryBackupDir As String

    ''' <summary>
    ''' Holds either CedarDir\Temp, when that folder exists at selection, or the Windows temp folder
    ''' without its trailing backslash.
    ''' </summary>
    Private mstrTempDir As String
    '
    Private mstrSqlAlarms As String
    ''' <summary>
    ''' These five hold whichever connection-string set the selection flags picked: ADO or .NET,
    ''' interactive or noninteractive.
    ''' </summary>
    Private mstrSqlConfig As String
    Private mstrSqlData As String
    Private mstrSqlDataShortTerm As String
    Private mstrSqlRealtime As String

    ''' <summary>
    ''' The entry collections and the problem list are created empty here, so Problems, DahsEntries
    ''' and the ChooseDahs methods work before the INI is read. The selected-DAHS fields stay 0,
    ''' False or Nothing until an entry is selected.
    ''' </summary>
    Public Sub New()
        mstrLocalComputerName = My.Computer.Name
        mobjDahsEntries = New List(Of ZZDahsIniEntry)
        mobjDahsEntriesDict = New Dictionary(Of Integer, ZZDahsIniEntry)
        mProblemsList = New List(Of String)
    End Sub

    ''' <summary>
    ''' Returns a read-only view over the live list, so messages added later, for example by
    ''' ChooseDahs4, also appear in a view the caller already holds.
    ''' </summary>
    Public Function Problems() As ReadOnlyCollection(Of String)
        Return mProblemsList.AsReadOnly
    End Function

    ''' <summary>
    ''' Asks for the key with an empty default, so a missing key, a missing section or an unreadable
    ''' file all give an empty string. Every caller treats empty as not set. Only an exception from
    ''' the call itself is logged, as ZZ-0161.
    ''' </summary>
    Private Function ReadStringFromIniFile(ByVal filename As String, ByVal sectionName As String, ByVal keyName As String) As String
        Dim sbText As StringBuilder, lngReturn As Int32
        sbText = New StringBuilder(New String(" "c, 255)) ' Initialize the size of your buffer
        Try
            lngReturn = APIGetPrivateProfileString(sectionName, keyName, "", sbText, sbText.Length, filename)
            ReadStringFromIniFile = sbText.ToString
        Catch ex As Exception
            AddCedarINIProblem("ZZ-0161: ReadStringFromIniFile failed; " & ex.Message)
            ReadStringFromIniFile = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Every message in this class goes through here, so Problems lists them in the order the steps
    ''' ran.
    ''' </summary>
    Private Sub AddCedarINIProblem(ByVal strText As String)
        mProblemsList.Add(strText)
    End Sub

    ''' <summary>
    ''' Nothing before ReadCedarINI3 runs, empty after a failed search, and the full path after a
    ''' successful one.
    ''' </summary>
    Public ReadOnly Property ActualCedarINI() As String
        Get
            Return mstrActualCedarINI
        End Get
    End Property
    ''' <summary>
    ''' Meaningful only after a selection; before that it is False.
    ''' </summary>
    Public ReadOnly Property SelectedDahsIsRemote() As Boolean
        Get
            Return mblnSelectedDahsIsRemote
        End Get
    End Property

    ''' <summary>
    ''' Holds only the sections that passed validation, in ascending DahsID order.
    ''' </summary>
    Public ReadOnly Property DahsEntries() As ReadOnlyCollection(Of ZZDahsIniEntry)
        Get
            Return mobjDahsEntries.AsReadOnly
        End Get
    End Property


    ''' <summary>
    ''' One-shot guard. It is set before any work starts, so even a failed first call blocks every
    ''' later call to the ReadCedarINI methods.
    ''' </summary>
    Private mblnReadCedarINI_HasBeenCalled As Boolean


    ''' <summary>
    ''' Reads for an interactive process and selects the ADO connection strings.
    ''' </summary>
    Public Function ReadCedarINI(ByVal setCpuAffinity As AppCategoryForProcessorAffinityEnum) As Boolean
        Return ReadCedarINI3(setCpuAffinity, False, False)
    End Function

    ''' <summary>
    ''' Same as ReadCedarINI3 with the ADO strings; the flag chooses the Noninteractive variants.
    ''' </summary>
    Public Function ReadCedarINI2(ByVal setCpuAffinity As AppCategoryForProcessorAffinityEnum, ByVal isNoninteractiveProcess As Boolean) As Boolean
        Return ReadCedarINI3(setCpuAffinity, isNoninteractiveProcess, False)
    End Function

    ''' <summary>
    ''' Returns True only when the INI is found, every Dahs section with a SiteID is valid, and the
    ''' lowest-numbered entry has been selected. If any section is invalid, the valid ones stay in
    ''' DahsEntries but no entry is selected and False is returned. A caller can still pick one of
    ''' them with a ChooseDahs method.
    ''' </summary>
    Public Function ReadCedarINI3(ByVal setCpuAffinity As AppCategoryForProcessorAffinityEnum, ByVal isNoninteractiveProcess As Boolean, ByVal useDotNetConnectionStrings As Boolean) As Boolean
        'locate or construct pathname of Cedar5.INI, then read info from it
        Dim strINI As String, blnOK As Boolean
        Dim objDahsEntry As ZZDahsIniEntry

        Dim strCedarSystemFolder As String
        Try
            If mblnReadCedarINI_HasBeenCalled Then
                AddCedarINIProblem("ZZ-0162: ReadCedarINI() has already been called")
                Return False
            End If
            mblnReadCedarINI_HasBeenCalled = True
            ' Cleared so that a failed search leaves ActualCedarINI empty rather than Nothing.
            mstrActualCedarINI = ""

            Try
                ' When the variable is unset this returns Nothing, and ReadCedarINI_FindINI then
                ' starts from the application's base folder.
                strCedarSystemFolder = Environment.GetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER")
            Catch ex As Exception
                strCedarSystemFolder = ""
            End Try

            strINI = ReadCedarINI_FindINI(strCedarSystemFolder)
            If String.IsNullOrEmpty(strINI) Then
                AddCedarINIProblem("ZZ-0163: Couldn't find Cedar5.INI file in '" & strCedarSystemFolder & "' or parent folders")
                Return False
            End If
            ' Recorded as a note, not an error, so Problems lists the INI path even when loading
            ' succeeds.
            AddCedarINIProblem("ZZ-0164: found INI file '" & strINI & "'")
            mstrActualCedarINI = strINI

            If ReadCedarINI_LoadCedar5INI(strINI) Then

                ' Reaching here with zero entries means no section had a SiteID, because an
                ' invalid section would already have made the load return False.
                If mobjDahsEntries.Count = 0 Then
                    AddCedarINIProblem("ZZ-0165: no DAHS entries found in '" & strINI & "'")
                    Return False
                End If

                ' Entries are added as the section numbers rise, so item 0 has the lowest DahsID,
                ' for example Dahs2 when there is no Dahs1 section.
                objDahsEntry = mobjDahsEntries.Item(0)
                ' The caller's flags are applied here, so the connection-string variant stays
                ' fixed until a ChooseDahs call changes it.
                SetPathsForThisDahsToUse(objDahsEntry.DahsID, isNoninteractiveProcess, useDotNetConnectionStrings)
                objDahsEntry = Nothing

                blnOK = True
            End If

            ' Runs even when loading failed. With no selection, every folder field is Nothing and
            ' each check in it is skipped.
            ReadCedarINI_MakeSureFoldersExist()

            Return blnOK
        Catch ex As Exception
            ' Any unexpected exception ends here with False, including one raised while selecting
            ' the entry.
            AddCedarINIProblem("ZZ-0166: Cannot read Ini file; " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the full path of the first Cedar5.INI found in the start folder or any of its
    ''' ancestors, or an empty string. For example, starting from D:\Cedar\System it checks
    ''' D:\Cedar\System, then D:\Cedar, then D:\ before giving up.
    ''' </summary>
    Private Function ReadCedarINI_FindINI(ByVal strPath As String) As String
        Dim blnFileExists As Boolean
        Dim strFNameOnly As String
        Dim strFullFileName As String
        Dim strParent As String
        Dim strINI As String

        strINI = String.Empty

        ' A start path that is not an existing folder is treated as a file path, or as a path
        ' whose last part is missing, and its parent folder is used. For example,
        ' D:\Cedar\System\Cedar5.INI becomes D:\Cedar\System. Nothing, or a path with no usable
        ' parent, falls back to the application's base folder.
        If Not Directory.Exists(strPath) Then
            If File.Exists(strPath) OrElse Directory.Exists(Path.GetDirectoryName(strPath)) Then
                strPath = Path.GetDirectoryName(strPath)
            Else
                strPath = AppDomain.CurrentDomain.BaseDirectory
            End If
        End If


        ' The loop stops on a hit or when strPath becomes empty. At a root such as D:\,
        ' GetDirectoryName returns Nothing; that value is copied into strPath and ends the loop
        ' through this test.
        Do While Not blnFileExists AndAlso Not String.IsNullOrEmpty(strPath)
            'does the requested file exist in this folder?
            strFNameOnly = cstrCedarIniFileName
            strFullFileName = System.IO.Path.Combine(strPath, strFNameOnly)
            If File.Exists(strFullFileName) Then
                blnFileExists = True
                strINI = strFullFileName
            Else
                'failing that, try the parent folder, until we hit the root. note: this does not yet support UNC paths
                Try
                    strParent = System.IO.Path.GetDirectoryName(strPath)
                    If (0 = String.Compare(strParent, strPath)) Then
                        ' GetDirectoryName returns the current directory once we've hit the system root, e.g. C:\ so we can stop looking
                        'return empty string to indicate that we did not find an INI file
                        Exit Do
                    Else
                        ' examine parent directory for the INI file next time.
                        strPath = strParent
                    End If
                Catch ex As Exception
                    'we have exhausted the path
                    Exit Do
                End Try
            End If
        Loop

        Return strINI
    End Function

    ''' <summary>
    ''' Scans sections Dahs1 to Dahs99 in order, and a section counts only if its SiteID is
    ''' non-empty. A counted section is read in full so every problem in it is reported, then kept
    ''' only if blnOK is still True. Returns False when any counted section was rejected, and True
    ''' otherwise, including when no section counted at all; the caller checks the count.
    ''' </summary>
    Private Function ReadCedarINI_LoadCedar5INI(ByVal strINI As String) As Boolean
        Dim objDahs As ZZDahsIniEntry, intDahsID As Integer, strSection As String, strText As String, blnAllOK As Boolean, blnOK As Boolean

        blnAllOK = True
        For intDahsID = 1 To 99
            ' Replace converts the integer to text, so 12 gives Dahs12.
            strSection = Replace(cstrIniFileSection_DahsX, "|", intDahsID)
            strText = Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SiteID))
            ' Stored in upper case. ChooseDahs4 uppercases its key before an exact comparison, so
            ' its matching depends on this.
            strText = strText.ToUpper
            ' An absent or blank SiteID means the section does not exist for this scan, and no
            ' problem is recorded for it.
            If Not String.IsNullOrEmpty(strText) Then
                blnOK = True
                objDahs = New ZZDahsIniEntry
                objDahs.SetSiteID(strText)
                objDahs.DahsID = intDahsID
                ' A purely numeric site ID such as 123 is rejected. The remaining keys are still
                ' read so their problems are reported too.
                If IsNumeric(strText) Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0167", strINI, objDahs.DahsID.ToString, cstrIniFileItem_SiteID, "may not be a number"))
                    blnOK = False
                End If

                objDahs.SetDahsComputerName(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_DahsComputerName)))
                If Len(objDahs.DahsComputerName) = 0 Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0168", strINI, objDahs.DahsID.ToString, cstrIniFileItem_DahsComputerName, "may not be blank"))
                    blnOK = False
                Else
                    ' The dash warnings are advice only and do not set blnOK to False.
                    If InStr(objDahs.DahsComputerName, "—") Then
                        AddCedarINIProblem("ZZ-0169: '" & strINI & "', DAHS " & objDahs.DahsID & ": 'DahsComputerName' contains an em dash. This may be incorrect, and a hyphen may be correct.")
                    End If
                    If InStr(objDahs.DahsComputerName, "–") Then
                        AddCedarINIProblem("ZZ-0170: '" & strINI & "', DAHS " & objDahs.DahsID & ": 'DahsComputerName' contains an en dash. This may be incorrect, and a hyphen may be correct.")
                    End If
                End If
                strText = Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_DahsDescription))
                objDahs.SetDahsDescription(strText)

                ' The HDR, TraceEnabled and LogFlushEnabled switches share one rule. They default
                ' to True, and a number sets the value through CBool, so 0 is False and any other
                ' number True. The word NO in any case sets False, and any other text, such as
                ' off, leaves True.
                objDahs.SetHDREnabled(True)
                strText = Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_HDREnable))
                If strText <> "" Then
                    If IsNumeric(strText) Then objDahs.SetHDREnabled(CBool(strText))
                    If StrComp(strText, "NO", vbTextCompare) = 0 Then objDahs.SetHDREnabled(False)
                End If

                ' Unknown remains when the key is blank or holds a word the Select below does not
                ' recognise.
                objDahs.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.Unknown)
                strText = Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_AutoOutputEnabled))
                If String.IsNullOrEmpty(strText) Then
                    ' present state will be retained
                Else
                    ' In the numeric form, 0 gives Disabled and any other number Enabled; the
                    ' timeout is not set in this branch.
                    If IsNumeric(strText) Then
                        If CBool(strText) Then
                            objDahs.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.Enabled)
                        Else
                            objDahs.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.Disabled)
                        End If
                    Else
                        Dim strParts() As String
                        strParts = strText.Split(","c)
                        ' Only the text before the first comma is matched, after uppercasing and
                        ' removing hyphens and underscores. Auto-Primary, auto_primary and
                        ' AUTOPRIMARY therefore all give AutoPrimaryDas.
                        Select Case strParts(0).ToUpper.Replace("-", "").Replace("_", "")
                            Case "YES"
                                objDahs.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.Enabled)
                            Case "NO"
                                objDahs.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.Disabled)
                            Case "AUTOPRIMARY"
                                objDahs.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.AutoPrimaryDas)
                            Case "AUTOSECONDARY"
                                objDahs.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.AutoSecondaryDas)
                            Case "AUTODAHSID", "AUTODASID"
                                objDahs.SetAutoOutputEnabledComplete(AutoOutputEnabledCompleteEnum.AutoDahsID)
                            Case Else
                                ' The complete value stays Unknown in this case, and parsing
                                ' continues with the timeout part.
                                AddCedarINIProblem("ZZ-0171: '" & strINI & "', DAHS " & objDahs.DahsID & ": 'AutoOutputEnabled' entry is not valid. Will assume 'YES'.")
                        End Select
                        ' The word form always gets a 60 default before the optional second part
                        ' is read. For example, AutoSecondary,90 gives 90 and AutoSecondary,-5
                        ' gives 0, while AutoSecondary,abc keeps 60 and records ZZ-0172.
                        objDahs.SetAutoOutputEnabledTimeout(60)
                        If UBound(strParts) >= 1 Then
                            If IsNumeric(strParts(1)) Then
                                ' Resume Next keeps 60 when CInt fails, for example on a number
                                ' too large for Integer.
                                On Error Resume Next
                                objDahs.SetAutoOutputEnabledTimeout(CInt(strParts(1)))
                                On Error GoTo 0
                                If objDahs.AutoOutputEnabledTimeout < 0 Then objDahs.SetAutoOutputEnabledTimeout(0)
                            Else
                                AddCedarINIProblem("ZZ-0172: '" & strINI & "', DAHS " & objDahs.DahsID & ": 'AutoOutputEnabled' timeout is not valid. Will use " & objDahs.AutoOutputEnabledTimeout & ".")
                            End If
                        End If
                    End If
                End If

                objDahs.SetExtraTraceMsgsEnabled(True)
                strText = Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_ExtraTraceMsgsEnabled))
                If strText <> "" Then
                    If IsNumeric(strText) Then objDahs.SetExtraTraceMsgsEnabled(CBool(strText))
                    If StrComp(strText, "NO", vbTextCompare) = 0 Then objDahs.SetExtraTraceMsgsEnabled(False)
                End If

                objDahs.SetLogFlushEnabled(True)
                strText = Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_LogFlushEnabled))
                If strText <> "" Then
                    If IsNumeric(strText) Then objDahs.SetLogFlushEnabled(CBool(strText))
                    If StrComp(strText, "NO", vbTextCompare) = 0 Then objDahs.SetLogFlushEnabled(False)
                End If

                ' ReportsURL is optional, and a blank value stays blank.
                objDahs.SetReportsURL(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_ReportsURL)))

                'Cedar filesystem paths ----------------------------
                objDahs.SetCedarDir(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_CedarDir)))
                ' A blank CedarDir disqualifies the section, because the logs fallback, secondary
                ' backup and temp folders are built from it.
                If objDahs.CedarDir = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0173", strINI, objDahs.DahsID.ToString, cstrIniFileItem_CedarDir))
                    blnOK = False
                End If
                '
                objDahs.SetCedarLogsDir(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_LogsDir)))
                ' A blank LogsDir falls back to CedarDir plus \Logs, so C:\Cedar gives
                ' C:\Cedar\Logs. ZZ-0174 is added only when CedarDir is blank as well.
                If objDahs.CedarLogsDir = "" Then
                    If objDahs.CedarDir = "" Then
                        AddCedarINIProblem(MakeINIErrorMsg("ZZ-0174", strINI, objDahs.DahsID.ToString, cstrIniFileItem_LogsDir))
                        blnOK = False
                    Else
                        objDahs.SetCedarLogsDir(objDahs.CedarDir & "\Logs")
                    End If
                End If

                'SQL Server connection strings ----------------------------
                objDahs.SetSqlConnectionString_Alarms(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_Alarms_ADO)))
                ' Each of the five plain ADO strings is required. A blank Noninteractive string
                ' copies the plain string of the same kind, so both variants are non-empty for
                ' every kept entry.
                If objDahs.SqlConnectionString_Alarms = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0175", strINI, objDahs.DahsID.ToString, cstrIniFileItem_SQLConnectionString_Alarms_ADO))
                    blnOK = False
                End If
                objDahs.SetSqlConnectionString_AlarmsNoninteractive(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_AlarmsNoninteractive_ADO)))
                If objDahs.SqlConnectionString_AlarmsNoninteractive = "" Then
                    objDahs.SetSqlConnectionString_AlarmsNoninteractive(objDahs.SqlConnectionString_Alarms)
                End If

                objDahs.SetSqlConnectionString_Config(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_Config_ADO)))
                If objDahs.SqlConnectionString_Config = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0176", strINI, objDahs.DahsID.ToString, cstrIniFileItem_SQLConnectionString_Config_ADO))
                    blnOK = False
                End If
                objDahs.SetSqlConnectionString_ConfigNoninteractive(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_ConfigNoninteractive_ADO)))
                If objDahs.SqlConnectionString_ConfigNoninteractive = "" Then
                    objDahs.SetSqlConnectionString_ConfigNoninteractive(objDahs.SqlConnectionString_Config)
                End If

                objDahs.SetSqlConnectionString_Data(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_Data_ADO)))
                If objDahs.SqlConnectionString_Data = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0177", strINI, objDahs.DahsID.ToString, cstrIniFileItem_SQLConnectionString_Data_ADO))
                    blnOK = False
                End If
                objDahs.SetSqlConnectionString_DataNoninteractive(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_DataNoninteractive_ADO)))
                If objDahs.SqlConnectionString_DataNoninteractive = "" Then
                    objDahs.SetSqlConnectionString_DataNoninteractive(objDahs.SqlConnectionString_Data)
                End If

                objDahs.SetSqlConnectionString_DataShortTerm(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_DataShortTerm_ADO)))
                If objDahs.SqlConnectionString_DataShortTerm = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0178", strINI, objDahs.DahsID.ToString, cstrIniFileItem_SQLConnectionString_DataShortTerm_ADO))
                    blnOK = False
                End If
                objDahs.SetSqlConnectionString_DataShortTermNoninteractive(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_DataShortTermNoninteractive_ADO)))
                If objDahs.SqlConnectionString_DataShortTermNoninteractive = "" Then
                    objDahs.SetSqlConnectionString_DataShortTermNoninteractive(objDahs.SqlConnectionString_DataShortTerm)
                End If

                objDahs.SetSqlConnectionString_Realtime(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_Realtime_ADO)))
                If objDahs.SqlConnectionString_Realtime = "" Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0179", strINI, objDahs.DahsID.ToString, cstrIniFileItem_SQLConnectionString_Realtime_ADO))
                    blnOK = False
                End If
                objDahs.SetSqlConnectionString_RealtimeNoninteractive(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_RealtimeNoninteractive_ADO)))
                If objDahs.SqlConnectionString_RealtimeNoninteractive = "" Then
                    objDahs.SetSqlConnectionString_RealtimeNoninteractive(objDahs.SqlConnectionString_Realtime)
                End If

                '
                objDahs.SetSqlConnectionString_Alarms_DotNet(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_Alarms_DotNet)))
                ' Each .NET string comes from its own key or, when that is blank, from the ADO
                ' string of the same kind with Provider and DataTypeCompatibility removed. A
                ' noninteractive .NET string is converted from the noninteractive ADO string,
                ' which may itself be a copy of the interactive one.
                If objDahs.SqlConnectionString_Alarms_DotNet = "" Then
                    objDahs.SetSqlConnectionString_Alarms_DotNet(ConvertADOConnectionStringToDotNet(objDahs.SqlConnectionString_Alarms))
                End If
                objDahs.SetSqlConnectionString_AlarmsNoninteractive_DotNet(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_AlarmsNoninteractive_DotNet)))
                If objDahs.SqlConnectionString_AlarmsNoninteractive_DotNet = "" Then
                    objDahs.SetSqlConnectionString_AlarmsNoninteractive_DotNet(ConvertADOConnectionStringToDotNet(objDahs.SqlConnectionString_AlarmsNoninteractive))
                End If

                objDahs.SetSqlConnectionString_Config_DotNet(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_Config_DotNet)))
                If objDahs.SqlConnectionString_Config_DotNet = "" Then
                    objDahs.SetSqlConnectionString_Config_DotNet(ConvertADOConnectionStringToDotNet(objDahs.SqlConnectionString_Config))
                End If
                objDahs.SetSqlConnectionString_ConfigNoninteractive_DotNet(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_ConfigNoninteractive_DotNet)))
                If objDahs.SqlConnectionString_ConfigNoninteractive_DotNet = "" Then
                    objDahs.SetSqlConnectionString_ConfigNoninteractive_DotNet(ConvertADOConnectionStringToDotNet(objDahs.SqlConnectionString_ConfigNoninteractive))
                End If

                objDahs.SetSqlConnectionString_Data_DotNet(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_Data_DotNet)))
                If objDahs.SqlConnectionString_Data_DotNet = "" Then
                    objDahs.SetSqlConnectionString_Data_DotNet(ConvertADOConnectionStringToDotNet(objDahs.SqlConnectionString_Data))
                End If
                objDahs.SetSqlConnectionString_DataNoninteractive_DotNet(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_DataNoninteractive_DotNet)))
                If objDahs.SqlConnectionString_DataNoninteractive_DotNet = "" Then
                    objDahs.SetSqlConnectionString_DataNoninteractive_DotNet(ConvertADOConnectionStringToDotNet(objDahs.SqlConnectionString_DataNoninteractive))
                End If

                objDahs.SetSqlConnectionString_DataShortTerm_DotNet(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_DataShortTerm_DotNet)))
                If objDahs.SqlConnectionString_DataShortTerm_DotNet = "" Then
                    objDahs.SetSqlConnectionString_DataShortTerm_DotNet(ConvertADOConnectionStringToDotNet(objDahs.SqlConnectionString_DataShortTerm))
                End If
                objDahs.SetSqlConnectionString_DataShortTermNoninteractive_DotNet(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_DataShortTermNoninteractive_DotNet)))
                If objDahs.SqlConnectionString_DataShortTermNoninteractive_DotNet = "" Then
                    objDahs.SetSqlConnectionString_DataShortTermNoninteractive_DotNet(ConvertADOConnectionStringToDotNet(objDahs.SqlConnectionString_DataShortTermNoninteractive))
                End If

                objDahs.SetSqlConnectionString_Realtime_DotNet(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_Realtime_DotNet)))
                If objDahs.SqlConnectionString_Realtime_DotNet = "" Then
                    objDahs.SetSqlConnectionString_Realtime_DotNet(ConvertADOConnectionStringToDotNet(objDahs.SqlConnectionString_Realtime))
                End If
                objDahs.SetSqlConnectionString_RealtimeNoninteractive_DotNet(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_SQLConnectionString_RealtimeNoninteractive_DotNet)))
                If objDahs.SqlConnectionString_RealtimeNoninteractive_DotNet = "" Then
                    objDahs.SetSqlConnectionString_RealtimeNoninteractive_DotNet(ConvertADOConnectionStringToDotNet(objDahs.SqlConnectionString_RealtimeNoninteractive))
                End If

                'Backups ----------------------------
                objDahs.SetPrimaryBackupDir(Trim(ReadStringFromIniFile(strINI, strSection, cstrIniFileItem_PrimaryBackupDir)))
                ' A blank BackupDir is reported but leaves blnOK unchanged, so the entry is still
                ' kept.
                If String.IsNullOrEmpty(objDahs.PrimaryBackupDir) Then
                    AddCedarINIProblem(MakeINIErrorMsg("ZZ-0180", strINI, objDahs.DahsID.ToString, cstrIniFileItem_PrimaryBackupDir))
                End If

                ' Called for every counted section, so each entry gets the same shared masks.
                LoadAffinityMasks(objDahs, strINI)

                ' DahsID comes from the loop counter, which is unique, so the dictionary Add never
                ' meets a duplicate key.
                If blnOK Then
                    mobjDahsEntries.Add(objDahs)
                    mobjDahsEntriesDict.Add(objDahs.DahsID, objDahs)
                Else
                    ' A rejected section is left out of both collections, but its problems stay in
                    ' the list.
                    AddCedarINIProblem($"ZZ-0181: DAHS{objDahs.DahsID} in '{strINI}' can't be used because one or more entries are invalid")
                    blnAllOK = False
                End If
                objDahs = Nothing
            End If
        Next intDahsID


        ReadCedarINI_LoadCedar5INI = blnAllOK
    End Function

    ''' <summary>
    ''' Reads each of the five mask keys from the shared AffinityMasks section. A 0x prefix is
    ''' rewritten to &amp;H so that IsNumeric and CInt accept hex: 0x0F becomes &amp;H0F and gives
    ''' 15, while 3 stays 3. Blank or non-numeric values are skipped without a problem, and the
    ''' entry's setter is not called for them. Replace is case-sensitive here, so a 0X prefix is not
    ''' rewritten.
    ''' </summary>
    Private Sub LoadAffinityMasks(ByVal objDahs As ZZDahsIniEntry, ByVal strINI As String)
        'read Affinity Masks from INI file and put them into the DAHS object
        Dim strValue As String, intValue As Integer

        strValue = Trim(ReadStringFromIniFile(strINI, cstrIniFileSection_AffinityMasks, cstrIniFileItem_AffinityMask_IOS))
        If strValue <> "" Then
            strValue = Replace(strValue, "0x", "&H")
            If IsNumeric(strValue) Then
                intValue = CInt(strValue)
                objDahs.SetAffinityMask_IOS(intValue)
            End If
        End If
        '
        strValue = Trim(ReadStringFromIniFile(strINI, cstrIniFileSection_AffinityMasks, cstrIniFileItem_AffinityMask_DR))
        If strValue <> "" Then
            strValue = Replace(strValue, "0x", "&H")
            If IsNumeric(strValue) Then
                intValue = CInt(strValue)
                objDahs.SetAffinityMask_DR(intValue)
            End If
        End If
        '
        strValue = Trim(ReadStringFromIniFile(strINI, cstrIniFileSection_AffinityMasks, cstrIniFileItem_AffinityMask_DM))
        If strValue <> "" Then
            strValue = Replace(strValue, "0x", "&H")
            If IsNumeric(strValue) Then
                intValue = CInt(strValue)
                objDahs.SetAffinityMask_DM(intValue)
            End If
        End If
        '
        strValue = Trim(ReadStringFromIniFile(strINI, cstrIniFileSection_AffinityMasks, cstrIniFileItem_AffinityMask_RG))
        If strValue <> "" Then
            strValue = Replace(strValue, "0x", "&H")
            If IsNumeric(strValue) Then
                intValue = CInt(strValue)
                objDahs.SetAffinityMask_RG(intValue)
            End If
        End If
        '
        strValue = Trim(ReadStringFromIniFile(strINI, cstrIniFileSection_AffinityMasks, cstrIniFileItem_AffinityMask_DBE))
        If strValue <> "" Then
            strValue = Replace(strValue, "0x", "&H")
            If IsNumeric(strValue) Then
                intValue = CInt(strValue)
                objDahs.SetAffinityMask_DBE(intValue)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the standard missing-or-invalid message, with strMsg appended after a semicolon when
    ''' given. For example, ZZ-0173, X.INI, 3 and CedarDir give: ZZ-0173: 'X.INI', DAHS 3: missing
    ''' or invalid value for 'CedarDir'.
    ''' </summary>
    Private Function MakeINIErrorMsg(ByVal strLocationCode As String, ByVal strINI As String _
            , ByVal strDahsID As String, ByVal strINIEntryName As String, Optional ByVal strMsg As String = "") As String
        If String.IsNullOrEmpty(strMsg) Then
            Return String.Format("{0}: '{1}', DAHS {2}: missing or invalid value for '{3}'",
                                          strLocationCode, strINI, strDahsID, strINIEntryName)
        Else
            Return String.Format("{0}: '{1}', DAHS {2}: missing or invalid value for '{3}'; {4}",
                                              strLocationCode, strINI, strDahsID, strINIEntryName, strMsg)
        End If
    End Function

    ''' <summary>
    ''' Selects by DahsID for an interactive process with the ADO strings; 0 means the first kept
    ''' entry.
    ''' </summary>
    Public Function ChooseDahs(ByVal lngDahsID As Integer) As Boolean
        Return ChooseDahs3(lngDahsID, False, False)
    End Function

    Public Function ChooseDahs2(ByVal lngDahsID As Integer, ByVal isNoninteractiveProcess As Boolean) As Boolean
        Return ChooseDahs3(lngDahsID, isNoninteractiveProcess, False)
    End Function

    ''' <summary>
    ''' Selects the entry with this DahsID, or the first kept entry when 0 is passed. An ID not
    ''' among the kept entries raises KeyNotFoundException in SetPathsForThisDahsToUse before any
    ''' field changes, so the previous selection stays and False is returned without a problem
    ''' message. No folders are created by this method.
    ''' </summary>
    Public Function ChooseDahs3(ByVal lngDahsID As Integer, ByVal isNoninteractiveProcess As Boolean, ByVal useDotNetConnectionStrings As Boolean) As Boolean
        On Error GoTo ERR_CATCH_ALL
        'if user doesn't specify, default to the first DAHS in the INI file
        If lngDahsID = 0 Then
            ' Takes the first kept entry, which has the lowest DahsID. An empty list leaves 0,
            ' which leads to ZZ-0182.
            For Each objDahs As ZZDahsIniEntry In DahsEntries
                lngDahsID = objDahs.DahsID
                Exit For
            Next
            If lngDahsID = 0 Then
                AddCedarINIProblem("ZZ-0182: no DAHS is defined")
                Return False
            End If
        End If
        SetPathsForThisDahsToUse(lngDahsID, isNoninteractiveProcess, useDotNetConnectionStrings)
        ChooseDahs3 = True
        Exit Function
EXIT_FUNCTION:
        Exit Function
ERR_CATCH_ALL:
        Return False
        Resume EXIT_FUNCTION
    End Function

    ''' <summary>
    ''' Selects by site ID. The key is uppercased and trimmed, then cut to 10 characters, so '
    ''' plant7 ' becomes PLANT7. It is then compared case-sensitively with each entry's SiteID. An
    ''' empty or Nothing key selects the first kept entry instead, and an unknown site ID logs
    ''' ZZ-0184, returns False and leaves the selection unchanged.
    ''' </summary>
    Public Function ChooseDahs4(ByVal strSiteID As String, ByVal isNoninteractiveProcess As Boolean, ByVal useDotNetConnectionStrings As Boolean) As Boolean
        Dim lngDahsID As Integer
        On Error GoTo ERR_CATCH_ALL

        If strSiteID Is Nothing Then strSiteID = ""
        strSiteID = Left(Trim(UCase(strSiteID)), clngSiteIDMaxLength)
        If Len(strSiteID) = 0 Then
            'if user doesn't specify, default to the first DAHS in the INI file
            For Each objDahs As ZZDahsIniEntry In DahsEntries
                lngDahsID = objDahs.DahsID
                Exit For
            Next
            If lngDahsID = 0 Then
                AddCedarINIProblem("ZZ-0183: no DAHS is defined")
                Return False
            End If
        End If

        ' Reached with 0 only when a site ID was given, because the empty-key branch either sets a
        ' nonzero ID or returns.
        If lngDahsID = 0 Then
            'find all DAHS entries with that siteid. if more than one, choose one with lowest DahsID
            For Each objDahs As ZZDahsIniEntry In DahsEntries
                If StrComp(objDahs.SiteID, strSiteID) = 0 Then
                    ' Several sections may share a site ID, and the lowest DahsID wins: matches in
                    ' Dahs4 and Dahs2 select 2.
                    If lngDahsID = 0 Or objDahs.DahsID < lngDahsID Then
                        lngDahsID = objDahs.DahsID
                    End If
                End If
            Next
            If lngDahsID = 0 Then
                AddCedarINIProblem("ZZ-0184: no DAHS is defined for site ID '" & strSiteID & "'")
                Return False
            End If
        End If
        SetPathsForThisDahsToUse(lngDahsID, isNoninteractiveProcess, useDotNetConnectionStrings)
        ChooseDahs4 = True
        Exit Function
EXIT_FUNCTION:
        Exit Function
ERR_CATCH_ALL:
        Return False
        Resume EXIT_FUNCTION
    End Function

    ''' <summary>
    ''' Builds a separate instance that knows only the first entry whose SiteID matches ignoring
    ''' case, then selects that entry there. The entry object is shared by reference with this
    ''' instance. The new instance gets its own problem list without this instance's messages, and
    ''' no folders are created for it. newInstance is always assigned, and the Boolean result
    ''' reports whether a matching entry was found.
    ''' </summary>
    Public Function ChooseDahs4GetNewInstanceWithSingleDahsInfo(ByVal strSiteID As String, ByVal isNoninteractiveProcess As Boolean, ByVal useDotNetConnectionStrings As Boolean, ByRef newInstance As ZZDahsIniMain) As Boolean

        Dim blnResult As Boolean = False
        newInstance = New ZZDahsIniMain()
        'The newInstance should be populated with the contents of this instance.
        newInstance.mstrActualCedarINI = Me.mstrActualCedarINI
        'mobjDahsEntries and mobjDahDictEntries should be samed as well, but reduced to the contents of the single DahsIniEntry to be sought for
        Dim dahsEnumerator As System.Collections.Generic.List(Of ZZDahsIniEntry).Enumerator
        Try
            dahsEnumerator = Me.mobjDahsEntries.GetEnumerator()
            While dahsEnumerator.MoveNext()
                Dim objDahs As ZZDahsIniEntry = dahsEnumerator.Current

                ' This comparison ignores case but does not trim or shorten the key. ChooseDahs4,
                ' which the new instance then runs with the same key, does both.
                If String.Compare(objDahs.SiteID, strSiteID, True) = 0 Then
                    newInstance.mobjDahsEntries.Add(objDahs)
                    newInstance.mobjDahsEntriesDict.Add(objDahs.DahsID, objDahs)

                    'call ChooseDahs4(strSiteID, isNoninteractiveProcess, useDotNetConnectionStrings) on the new instance.
                    newInstance.ChooseDahs4(strSiteID, isNoninteractiveProcess, useDotNetConnectionStrings)
                    blnResult = True
                    Exit While
                End If

            End While
        Finally
            ' The List enumerator is a structure, and Dispose runs in Finally even when an
            ' exception leaves the loop.
            dahsEnumerator.Dispose()
        End Try

        If blnResult = False Then
            newInstance.AddCedarINIProblem(String.Format("ZZ-0185: Did not find DahsIniEntry for SiteID '{0}'", strSiteID))
        End If

        Return blnResult
    End Function

    ''' <summary>
    ''' Copies the chosen entry's values into the selected-DAHS fields and derives the folders from
    ''' them. The dictionary lookup throws KeyNotFoundException for an ID not among the kept
    ''' entries, before any field changes. For example, CedarDir C:\Cedar with a blank LogsDir gives
    ''' logs C:\Cedar\Logs, mail logs C:\Cedar\Logs\MailLogs and secondary backup
    ''' C:\Cedar\SecondaryBackup.
    ''' </summary>
    Private Sub SetPathsForThisDahsToUse(ByVal lngDahsID As Integer, ByVal isNoninteractiveProcess As Boolean, ByVal useDotNetConnectionStrings As Boolean)
        With mobjDahsEntriesDict(lngDahsID)
            mlngDahsID = .DahsID
            mstrSiteID = .SiteID
            mstrDahsComputerName = .DahsComputerName
            ' The comparison ignores case, so plant-01 on a machine named PLANT-01 counts as
            ' local.
            mblnSelectedDahsIsRemote = Not (StrComp(.DahsComputerName, My.Computer.Name, vbTextCompare) = 0)
            mstrDahsDescription = .DahsDescription

            mblnHDREnabled = .HDREnabled
            mblnAutoOutputEnabled = .AutoOutputEnabled
            mlngAutoOutputEnabledComplete = .AutoOutputEnabledComplete
            mlngAutoOutputEnabledTimeout = .AutoOutputEnabledTimeout
            mblnExtraTraceMsgsEnabled = .ExtraTraceMsgsEnabled
            mblnLogFlushEnabled = .LogFlushEnabled

            mstrReportsURL = .ReportsURL

            'Cedar filesystem paths ----------------------------
            mstrCedarDir = StripTrailingBackslash(.CedarDir)
            ' The system folder is read again from the environment. When that is unset, the folder
            ' where the INI was found is used.
            mstrCedarSystemDir = Environment.GetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER")
            ' When the variable is unset, the folder where Cedar5.INI was found is used. A value
            ' from the environment is used as given, trailing backslash included.
            If String.IsNullOrEmpty(mstrCedarSystemDir) Then mstrCedarSystemDir = Path.GetDirectoryName(mstrActualCedarINI)
            mstrLogsDir = StripTrailingBackslash(.CedarLogsDir)
            mstrMailLogsDir = mstrLogsDir & "\MailLogs"

            'Backups ----------------------------
            mstrPrimaryBackupDir = StripTrailingBackslash(.PrimaryBackupDir)
            mstrSecondaryBackupDir = mstrCedarDir & "\" & cstrSecondaryBackupDir

            mstrCustomReportTemplatesDir = mstrCedarSystemDir & "\" & cstrCustomReportTemplatesDir
            mstrTempDir = mstrCedarDir & "\" & cstrTempDir
            ' A missing CedarDir\Temp is replaced here rather than created, so that folder must
            ' already exist at selection to be used.
            If Directory.Exists(mstrTempDir) = False Then
                'use the Windows temp folder if the Cedar temp folder cannot be found
                mstrTempDir = StripTrailingBackslash(Path.GetTempPath)
            End If

            'SQL Server DB connection strings ----------------------------
            If useDotNetConnectionStrings = False Then
                If isNoninteractiveProcess Then
                    'ADO version
                    mstrSqlAlarms = .SqlConnectionString_AlarmsNoninteractive
                    mstrSqlConfig = .SqlConnectionString_ConfigNoninteractive
                    mstrSqlData = .SqlConnectionString_DataNoninteractive
                    mstrSqlDataShortTerm = .SqlConnectionString_DataShortTermNoninteractive
                    mstrSqlRealtime = .SqlConnectionString_RealtimeNoninteractive
                Else
                    'ADO version
                    mstrSqlAlarms = .SqlConnectionString_Alarms
                    mstrSqlConfig = .SqlConnectionString_Config
                    mstrSqlData = .SqlConnectionString_Data
                    mstrSqlDataShortTerm = .SqlConnectionString_DataShortTerm
                    mstrSqlRealtime = .SqlConnectionString_Realtime
                End If
            Else
                If isNoninteractiveProcess Then
                    'DotNet version
                    mstrSqlAlarms = .SqlConnectionString_AlarmsNoninteractive_DotNet
                    mstrSqlConfig = .SqlConnectionString_ConfigNoninteractive_DotNet
                    mstrSqlData = .SqlConnectionString_DataNoninteractive_DotNet
                    mstrSqlDataShortTerm = .SqlConnectionString_DataShortTermNoninteractive_DotNet
                    mstrSqlRealtime = .SqlConnectionString_RealtimeNoninteractive_DotNet
                Else
                    'DotNet version
                    mstrSqlAlarms = .SqlConnectionString_Alarms_DotNet
                    mstrSqlConfig = .SqlConnectionString_Config_DotNet
                    mstrSqlData = .SqlConnectionString_Data_DotNet
                    mstrSqlDataShortTerm = .SqlConnectionString_DataShortTerm_DotNet
                    mstrSqlRealtime = .SqlConnectionString_Realtime_DotNet
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Creates each derived folder that has a value and does not exist yet; CreateDirectory also
    ''' builds any missing parent folders. A failure on one folder is logged as ZZ-0186, and Resume
    ''' Next moves on to the next check. Only ReadCedarINI3 calls this, so a later ChooseDahs
    ''' selection does not get its folders created.
    ''' </summary>
    Private Sub ReadCedarINI_MakeSureFoldersExist()
        On Error GoTo ERR_CATCH_ALL

        ' The non-short-circuit And evaluates Directory.Exists even for an empty value. Exists
        ' returns False for it without throwing, so the emptiness test still decides.
        If Not Directory.Exists(mstrCedarDir) And mstrCedarDir <> "" Then
            Directory.CreateDirectory(mstrCedarDir)
        End If
        If Not Directory.Exists(mstrCedarSystemDir) And mstrCedarSystemDir <> "" Then
            Directory.CreateDirectory(mstrCedarSystemDir)
        End If

        If Not Directory.Exists(mstrLogsDir) And mstrLogsDir <> "" Then
            Directory.CreateDirectory(mstrLogsDir)
        End If
        '
        If Not Directory.Exists(mstrMailLogsDir) And mstrMailLogsDir <> "" Then
            Directory.CreateDirectory(mstrMailLogsDir)
        End If
        '
        If Not Directory.Exists(mstrCustomReportTemplatesDir) And mstrCustomReportTemplatesDir <> "" Then
            Directory.CreateDirectory(mstrCustomReportTemplatesDir)
        End If
        '
        If mstrSecondaryBackupDir <> "" Then
            If Not Directory.Exists(mstrSecondaryBackupDir) And mstrSecondaryBackupDir <> "" Then
                Directory.CreateDirectory(mstrSecondaryBackupDir)
            End If
        End If
        '
        If Not Directory.Exists(mstrTempDir) And mstrTempDir <> "" Then
            Directory.CreateDirectory(mstrTempDir)
        End If

        Exit Sub
ERR_CATCH_ALL:
        AddCedarINIProblem("ZZ-0186: " & Err.Number & ", " & Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Removes at most one trailing backslash, so C:\Cedar\ gives C:\Cedar. An empty string or
    ''' Nothing comes back unchanged.
    ''' </summary>
    Friend Function StripTrailingBackslash(ByVal strPath As String) As String

        If Right(strPath, 1) = "\" Then
            strPath = Left(strPath, Len(strPath) - 1)
        End If
        Return strPath
    End Function

    ''' <summary>
    ''' For example, Provider=SQLOLEDB;Data Source=srv;Initial Catalog=db becomes Data
    ''' Source=srv;Initial Catalog=db. An empty ADO string stays empty.
    ''' </summary>
    Private Function ConvertADOConnectionStringToDotNet(ByVal strConnection As String) As String
        Dim myConnection As String

        myConnection = strConnection
        myConnection = ConvertADOConnectionStringToDotNet_RemoveOneItem(myConnection, "Provider")
        myConnection = ConvertADOConnectionStringToDotNet_RemoveOneItem(myConnection, "DataTypeCompatibility")

        Return Trim(myConnection)
    End Function

    ''' <summary>
    ''' Finds the first case-insensitive occurrence of the item name anywhere in the string, keeps
    ''' everything before it, and resumes after the next semicolon. When no semicolon follows,
    ''' everything from the item onward is dropped: Data Source=srv;DataTypeCompatibility=80 gives
    ''' Data Source=srv;. When the name is absent, the string is returned unchanged.
    ''' </summary>
    Private Function ConvertADOConnectionStringToDotNet_RemoveOneItem(ByVal strConnection As String, ByVal strItemToStrip As String) As String
        Dim lngLoc1 As Integer      'start of item in connection string
        Dim lngLoc2 As Integer      'end of item in connection string

        ConvertADOConnectionStringToDotNet_RemoveOneItem = strConnection

        lngLoc1 = InStr(1, strConnection, strItemToStrip, vbTextCompare)
        If lngLoc1 Then
            ConvertADOConnectionStringToDotNet_RemoveOneItem = Left(strConnection, lngLoc1 - 1)
            lngLoc2 = InStr(lngLoc1 + 1, strConnection, ";", vbTextCompare)
            If lngLoc2 Then
                ConvertADOConnectionStringToDotNet_RemoveOneItem = ConvertADOConnectionStringToDotNet_RemoveOneItem & Mid(strConnection, lngLoc2 + 1)
            End If
        End If

    End Function

    ''' <summary>
    ''' The read-only properties from here on expose the values SetPathsForThisDahsToUse copied at
    ''' the last selection. Before any selection they return 0, False or Nothing.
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
    ''' This is the machine name as of construction, not the DAHS computer name.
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
    ''' <summary>
    ''' Holds the enum value parsed from the INI by ReadCedarINI_LoadCedar5INI.
    ''' </summary>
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
    ''' Comes from CEDAR5_SYSTEM_FOLDER at selection, or from the INI's folder when that variable is
    ''' unset.
    ''' </summary>
    Public ReadOnly Property CedarSystemDir() As String
        Get
            Return mstrCedarSystemDir
        End Get
    End Property
    ''' <summary>
    ''' Returns the LogsDir value, already stripped of one trailing backslash.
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
    ''' <summary>
    ''' This folder sits under CedarSystemDir, not under CedarDir.
    ''' </summary>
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
    ''' <summary>
    ''' Always CedarDir\SecondaryBackup; no INI key sets it.
    ''' </summary>
    Public ReadOnly Property SecondaryBackupDir() As String
        Get
            Return mstrSecondaryBackupDir
        End Get
    End Property
    '
    Public ReadOnly Property TempDir() As String
        Get
            Return mstrTempDir
        End Get
    End Property
    '
    Public ReadOnly Property SqlConnectionString_Alarms() As String
        Get
            ' Holds the ADO or .NET, interactive or noninteractive variant chosen by the flags of
            ' the last selection. Callers must know which flags they passed.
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
    ''' Builds name=value lines from the public properties. Values that are Nothing print as empty
    ''' text after the equals sign, Booleans print as True or False, and connection strings are
    ''' included in full.
    ''' </summary>
    Public Function GetInfoArray() As List(Of String)
        Dim objList As List(Of String) = New List(Of String)


        objList.Add("ActualCedarINI=" & ActualCedarINI)
        objList.Add("DahsEntries.Count=" & DahsEntries.Count)
        '
        objList.Add("DahsID=" & DahsID)
        objList.Add("SiteID=" & SiteID)
        objList.Add("DahsComputerName=" & DahsComputerName)
        objList.Add("DahsDescription=" & DahsDescription)
        objList.Add("LocalComputerName=" & LocalComputerName)
        '
        objList.Add("HDREnabled=" & HDREnabled)
        objList.Add("AutoOutputEnabled=" & AutoOutputEnabled)
        objList.Add("AutoOutputEnabledComplete=" & AutoOutputEnabledComplete)
        objList.Add("AutoOutputEnabledTimeout=" & AutoOutputEnabledTimeout)
        objList.Add("ExtraTraceMsgsEnabled=" & ExtraTraceMsgsEnabled)
        objList.Add("LogFlushEnabled=" & LogFlushEnabled)
        objList.Add("CedarDir=" & CedarDir)
        objList.Add("CedarSystemDir=" & CedarSystemDir)
        objList.Add("CedarLogsDir=" & CedarLogsDir)
        objList.Add("CedarCustomReportTemplatesDir=" & CedarCustomReportTemplatesDir)
        objList.Add("PrimaryBackupDir=" & PrimaryBackupDir)
        objList.Add("SecondaryBackupDir=" & SecondaryBackupDir)
        objList.Add("TempDir=" & TempDir)
        '
        objList.Add("SqlConnectionString_Alarms=" & SqlConnectionString_Alarms)
        objList.Add("SqlConnectionString_Config=" & SqlConnectionString_Config)
        objList.Add("SqlConnectionString_Data=" & SqlConnectionString_Data)
        objList.Add("SqlConnectionString_DataShortTerm=" & SqlConnectionString_DataShortTerm)
        objList.Add("SqlConnectionString_Realtime=" & SqlConnectionString_Realtime)
        '
        objList.Add("ReportsURL=" & ReportsURL)
        '

        Return objList
    End Function


End Class
