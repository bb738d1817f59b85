Option Strict On
Option Explicit On
Option Infer Off

Public Class frmMain

    ''' <summary>
    ''' Per-parameter export settings. SetModulars builds one for each SYBENO parameter id, and
    ''' GetSYBENOFileContents reads it back by that id when writing rows.
    ''' </summary>
    Private Structure SYBENOParameterArguments
        Dim SYBENOParamName As String
        Dim ValueFlagCommaSeperated As Boolean 'true for value and flag are comma seperated(value,flag); false for single column
        ''' <summary>
        ''' Holds the value read from Interval_TimeSec, which is in seconds. GetSYBENOFileContents
        ''' treats exactly 86400 as one daily value; any other number, zero included, produces 24
        ''' hourly values.
        ''' </summary>
        Dim Interval As Integer 'to choose daily or hourly data
    End Structure

    ''' <summary>
    ''' These six lookup keys are read in SetModulars and written in
    ''' SettingsToolStripMenuItem_Click, both under the selected site id. Read and write must use
    ''' the same key text, or values saved under one key are never read back.
    ''' </summary>
    Private MCONST_LOOKUPKEY_SITENAME As String = "SYBENO:FTP:SiteName"
    Private MCONST_LOOKUPKEY_USERNAME As String = "SYBENO:FTP:UserName"
    Private MCONST_LOOKUPKEY_USERPASSWORD As String = "SYBENO:FTP:UserPassword"
    Private MCONST_LOOKUPKEY_FTPSITE As String = "SYBENO:FTP:FTPSite"
    Private MCONST_LOOKUPKEY_FTPDIR As String = "SYBENO:FTP:FTPDirectory"
    Private MCONST_LOOKUPKEY_FILEPREFIX As String = "SYBENO:FTP:FileNamePrefix"
    ''' <summary>
    ''' Set only from the /AUTO argument, before the DI wrapper is created. That way the MsgBox
    ''' guards in load, in the settings read and in submit all see it.
    ''' </summary>
    Private mSuppressMsgBox As Boolean 'running auto mode; suppress message boxes
    Private mMessageWindow As MessageWindow
    ''' <summary>
    ''' Holds the upper-cased names of every file that parses as a SYBENO file, whatever its age.
    ''' The duplicate check in cmdSubmitFTP_Click therefore also finds files older than the listed
    ''' window. BrowseFTPSite leaves this non-null on every path.
    ''' </summary>
    Private mftpFiles As List(Of String) 'list of filenames existing on ftp site
    ''' <summary>
    ''' Keyed by the date parsed from the file name, with the name kept in its listed case. Only
    ''' files from the last three months are kept, and a later name for the same date replaces an
    ''' earlier one.
    ''' </summary>
    Private mftpFilesToShow As SortedList(Of Date, String) 'list of filenames to show in listview
    Private mftpSite As String 'ftp site
    Private mftpDir As String 'ftp site directory
    Private mFileNamePrefix As String 'used in SYBENO file name
    Private mSiteName As String 'site name written in the SYBENO file
    Private mUserName As String 'user name for ftp site
    Private mUserPassword As String 'user password for ftp site
    ''' <summary>
    ''' Nothing when DI setup failed. Code that needs DI data checks for Nothing and then skips the
    ''' alarm or falls back to default FTP settings.
    ''' </summary>
    Private mDIWrapper As Lantarel.Common.CedarAxBridge.DIWrapper
    ''' <summary>
    ''' Rebuilt from scratch on each SetModulars call, so changing DAHS drops the parameters of the
    ''' previous one.
    ''' </summary>
    Private mSYBENOPIDs As Dictionary(Of Integer, SYBENOParameterArguments)
    Private mSSWrapper As Lantarel.Common.CedarAxBridge.StringServerWrapper
    Private mZZLogFile As ZZLogFile
    Private mZZDahsIni As ZZDahsIniMain

    Public ReadOnly Property MlogFilePrefix() As String
        Get
            Return "SYBENOFTP"
        End Get
    End Property

    ''' <summary>
    ''' Valid only after ReadCedarINI2 has run in frmMain_Load, because the log directory comes from
    ''' the ini data.
    ''' </summary>
    Public ReadOnly Property MlogFilePath1() As String
        Get
            Return mZZDahsIni.CedarLogsDir
        End Get
    End Property

    ''' <summary>
    ''' Combines the ini log directory with the fixed "SYBENOFTP" prefix through BuildLogFilename.
    ''' It is read once, when the log starts in frmMain_Load.
    ''' </summary>
    Public ReadOnly Property MFullLogFileNameAndPath() As String
        Get
            Return ZZLogFile.BuildLogFilename(MlogFilePath1, MlogFilePrefix, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Startup runs in a fixed order: parse the arguments, read the ini, start the log, create the
    ''' wrappers, load the FTP settings, list the site, then fill the list view. In automatic mode
    ''' it then submits yesterday's file and closes the form.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AboutToolStripMenuItem.Visible = False
        TechnicalSupportToolStripMenuItem.Visible = False
        mZZLogFile = New ZZLogFile
        mZZDahsIni = New ZZDahsIniMain
        Dim Automatic_Mode As Boolean = False
        mSuppressMsgBox = False
        Dim blnIniRead As Boolean
        Dim intArgDahsid As Integer = 0
        Dim strarg As String, strDahs As String, strLogFilePath As String

        ' Argument matching is case-insensitive and uses Contains, so a switch is recognised
        ' anywhere inside an argument.
        If My.Application.CommandLineArgs.Count <> 0 Then
            For Each strarg In My.Application.CommandLineArgs
                If strarg.ToUpper.Contains("/AUTO") Then
                    Automatic_Mode = True
                End If
                ' For example "/dahsid=3" is upper-cased to "/DAHSID=3", which leaves "3" and
                ' parses to 3. A non-numeric remainder leaves 0, because TryParse writes 0 when it
                ' fails.
                If strarg.ToUpper.Contains("/DAHSID=") Then
                    strDahs = strarg.ToUpper.Replace("/DAHSID=", "")
                    Int32.TryParse(strDahs, intArgDahsid)
                End If
            Next
        End If

        ' The ini must be read before StartLog, because MFullLogFileNameAndPath takes its
        ' directory from the ini data.
        blnIniRead = mZZDahsIni.ReadCedarINI2(AppCategoryForProcessorAffinityEnum.NotApplicable, False)
        If blnIniRead = True Then
            strLogFilePath = MlogFilePath1
        End If

        ' The log is started before the DI wrapper is created, so a DI setup failure reported
        ' through LogAndMessage still reaches the log file.
        mZZLogFile.StartLog(MFullLogFileNameAndPath, Nothing, ZZLogFile.LogFileOptions.ShowTimestamp)

        If Automatic_Mode Then
            ' Set before the wrappers and SetModulars run, so none of their failure paths opens a
            ' message box in unattended runs.
            mSuppressMsgBox = True
            Me.Visible = False
            'reporting date for automatic processing
            dtmPicker.Value = Date.Now.Date.AddDays(-1)
            mMessageWindow = Nothing
        Else
            ' The message window and its event subscription exist only in interactive mode.
            ' FormClosing removes the handler under the same condition.
            mMessageWindow = New MessageWindow
            AddHandler Lantarel.Common.General.MessageRaising.LantarelMessage, AddressOf LantarelMessageEventHandler
        End If

        ' Uses the DAHS id from /DAHSID, or 0 when the argument was absent or not numeric.
        mDIWrapper = New Lantarel.Common.CedarAxBridge.DIWrapper(intArgDahsid, _
            "SYBENO FTP", Lantarel.Common.CedarAxBridge.COMWrapperVersion.CemsLTS1)
        ' On failure the submit button is disabled and the wrapper is set to Nothing. SetModulars
        ' then falls back to empty FTP settings with an "anonymous" user.
        If mDIWrapper.SetupIsOK = False Then
            LogAndMessage("Error loading DI. [SYBENOFTP-0004]")
            If Not mSuppressMsgBox Then
                MsgBox("Error loading DI. [SYBENOFTP-0005]", MsgBoxStyle.Critical)
            End If
            cmdSubmitFTP.Enabled = False
            mDIWrapper = Nothing
        End If

        ' The string-server wrapper is used only by the Change DAHS menu, so that menu is disabled
        ' when its setup fails.
        mSSWrapper = New Lantarel.Common.CedarAxBridge.StringServerWrapper(Lantarel.Common.CedarAxBridge.COMWrapperVersion.CemsLTS1)
        If mSSWrapper.SetupIsOK = False Then
            ChangeDAHSToolStripMenuItem.Enabled = False
            mSSWrapper = Nothing
        End If

        ' Must run before BrowseFTPSite, because it fills the site, directory, credentials and
        ' file prefix that the listing uses.
        SetModulars(mDIWrapper)

        'list the files on the ftp site
        Dim blnListedOK As Boolean = BrowseFTPSite(mftpSite, mftpDir, mUserName, mUserPassword)

        'show the available files in listview
        LoadListView(mftpSite, mftpDir)

        ' ControlChars.NewLine splits each button caption over two lines.
        cmdSubmitFTP.Text = "Submit Date" & ControlChars.NewLine & "( to ftp site )"
        cmdCreateCSV.Text = "Create csv..." & ControlChars.NewLine & "( to file )"

        ' Submits only when the listing succeeded, because the existing-file check in
        ' cmdSubmitFTP_Click relies on mftpFiles. If the listing failed, an alarm is written
        ' instead, provided a DI exists.
        If Automatic_Mode Then
            If blnListedOK Then
                cmdSubmitFTP_Click(Me, New EventArgs)
            ElseIf mDIWrapper IsNot Nothing Then
                mDIWrapper.WriteMessageToAlarms(Date.Now, String.Format("Did not submit SYBENO FTP data for '{0}'; could not list the FTP site", dtmPicker.Value.ToShortDateString), _
                          "DAS", Lantarel.Common.CedarAxBridge.C5AlarmSeverityEnum.CheckLog, _
                          "", "SYBENOFTP-0016")
            End If
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Undoes what load set up: the message handler, the message window and both COM wrappers. The
    ''' log is stopped last.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If mMessageWindow IsNot Nothing Then
            RemoveHandler Lantarel.Common.General.MessageRaising.LantarelMessage, AddressOf LantarelMessageEventHandler
            mMessageWindow.Close()
            mMessageWindow = Nothing
        End If
        If mDIWrapper IsNot Nothing Then
            mDIWrapper.Dispose()
        End If
        If mSSWrapper IsNot Nothing Then
            mSSWrapper.Dispose()
        End If
        mZZLogFile.StopLog()
    End Sub

    ''' <summary>
    ''' Maps message severity to a colour. A serious-error flag or Serious severity gives red,
    ''' Warning or Error gives gold, and anything else is written in the window's default colour.
    ''' </summary>
    Private Sub LantarelMessageEventHandler(ByVal sender As Object, ByVal e As Lantarel.Common.General.MessageEventArgs)
        Dim msgcolor As Nullable(Of Drawing.Color)
        msgcolor = Nothing
        If e.IsSeriousError Then
            msgcolor = Drawing.Color.Red
        Else
            Select Case e.Severity
                Case Lantarel.Common.General.SeverityLevel.Warning, Lantarel.Common.General.SeverityLevel.Error
                    msgcolor = Drawing.Color.Gold
                Case Lantarel.Common.General.SeverityLevel.Serious
                    msgcolor = Drawing.Color.Red
            End Select
        End If
        If msgcolor IsNot Nothing Then
            LogAndMessage(e.TextAndSeverity, msgcolor.Value)
        Else
            LogAndMessage(e.TextAndSeverity)
        End If
    End Sub

    ''' <summary>
    ''' Both outputs are optional. In automatic mode no message window exists, so text goes only to
    ''' the log file.
    ''' </summary>
    Private Sub LogAndMessage(ByVal msg As String, ByVal msgcolor As Drawing.Color)
        If mZZLogFile IsNot Nothing Then
            mZZLogFile.WriteToLog(msg, False)
        End If
        If mMessageWindow IsNot Nothing Then
            mMessageWindow.AddEntry(msg, msgcolor)
        End If
    End Sub
    ''' <summary>
    ''' Overload without a colour; the message window applies its own default.
    ''' </summary>
    Private Sub LogAndMessage(ByVal msg As String)
        If mZZLogFile IsNot Nothing Then
            mZZLogFile.WriteToLog(msg, False)
        End If
        If mMessageWindow IsNot Nothing Then
            mMessageWindow.AddEntry(msg)
        End If
    End Sub

    ''' <summary>
    ''' The location code tags which caller logged the settings. The password is written as "****"
    ''' when set and as blank when empty, so it never appears in the log.
    ''' </summary>
    Private Sub WriteFtpSettingsToLog(ByVal locationCode As String)
        LogAndMessage(String.Format("FTP settings [{0}]", locationCode))
        LogAndMessage("    FTP Site      =" & mftpSite)
        LogAndMessage("    FTP Dir       =" & mftpDir)
        LogAndMessage("    SiteName      =" & mSiteName)
        LogAndMessage("    UserName      =" & mUserName)
        If String.IsNullOrEmpty(mUserPassword) Then
            LogAndMessage("    UserPassword  =")
        Else
            LogAndMessage("    UserPassword  =****")
        End If
        LogAndMessage("    FileNamePrefix=" & mFileNamePrefix)
    End Sub


    ''' <summary>
    ''' Loads everything the upload needs from the DI: the map of SYBENO parameters, and the six FTP
    ''' settings from lookup items under the selected site. Each failure path ends with the same
    ''' defaults: empty values and an "anonymous" user.
    ''' </summary>
    Private Sub SetModulars(ByVal di As Lantarel.Common.CedarAxBridge.DIWrapper)
        Dim intPIDs() As Integer
        Dim intPid As Integer
        Dim structArgs As SYBENOParameterArguments
        Dim ltsmain As Lantarel.Common.CedarAxBridge.LTSMainWrapper
        Dim lti As Lantarel.Common.CedarAxBridge.LTSItemRecord

        mSYBENOPIDs = New Dictionary(Of Integer, SYBENOParameterArguments)
        If di IsNot Nothing Then
            ' Returns the ids of the parameters whose type is SYBENOFTP. A Nothing or empty result
            ' leaves the map empty, and the file then holds only its two header lines.
            intPIDs = di.GetListOfTypeXPIDs(Lantarel.Common.CedarAxBridge.ParameterTypeEnum.SYBENOFTP)
            If intPIDs IsNot Nothing AndAlso intPIDs.Length > 0 Then
                For Each intPid In intPIDs
                    ' Resets every field of the structure so nothing carries over from the
                    ' previous parameter.
                    structArgs = Nothing
                    ' The export name comes from UserSpare2 when it is set; otherwise the
                    ' parameter's own name is used.
                    structArgs.SYBENOParamName = di.Param_GetSpecialValue_String(intPid, Lantarel.Common.CedarAxBridge.SpecialValueIntegerEnum.UserSpare2)
                    If String.IsNullOrEmpty(structArgs.SYBENOParamName) Then
                        structArgs.SYBENOParamName = di.Param_Name(intPid)
                    End If
                    structArgs.ValueFlagCommaSeperated = di.Param_GetSpecialValue_Boolean(intPid, Lantarel.Common.CedarAxBridge.SpecialValueIntegerEnum.UserSpare3)
                    structArgs.Interval = di.Param_GetSpecialValue_Integer(intPid, Lantarel.Common.CedarAxBridge.SpecialValueIntegerEnum.Interval_TimeSec)
                    mSYBENOPIDs.Add(intPid, structArgs)
                Next
            End If

            'get ftp access info
            Try
                Dim strlookupcode As String = ""
                Dim blndodatabase As Boolean = False
                lti = Nothing
                ltsmain = New Lantarel.Common.CedarAxBridge.LTSMainWrapper(Lantarel.Common.CedarAxBridge.COMWrapperVersion.CemsLTS1)
                ' Lookups run only when the wrapper accepts the selected site's connections;
                ' otherwise the else branch applies the defaults.
                blndodatabase = ltsmain.SetupSiteID(di.SelectedDahs_SiteID, _
                                                  di.SelectedDahs_ConfigConnection, _
                                                  di.SelectedDahs_AlarmConnection, _
                                                  di.SelectedDahs_DataConnection, _
                                                  di.SelectedDahs_DataShortTermConnection, _
                                                  di.SelectedDahs_RealtimeConnection)
                If blndodatabase Then
                    strlookupcode = MCONST_LOOKUPKEY_SITENAME
                    ' Each key is read separately, and a missing item yields an empty string, so a
                    ' partial configuration still loads.
                    lti = ltsmain.GetSingleItem(di.SelectedDahs_SiteID, strlookupcode, False, "")
                    If lti IsNot Nothing Then
                        mSiteName = lti.ItemValue
                    Else
                        mSiteName = ""
                    End If

                    strlookupcode = MCONST_LOOKUPKEY_USERNAME
                    lti = ltsmain.GetSingleItem(di.SelectedDahs_SiteID, strlookupcode, False, "")
                    If lti IsNot Nothing Then
                        mUserName = lti.ItemValue
                    Else
                        mUserName = ""
                    End If

                    strlookupcode = MCONST_LOOKUPKEY_USERPASSWORD
                    lti = ltsmain.GetSingleItem(di.SelectedDahs_SiteID, strlookupcode, False, "")
                    If lti IsNot Nothing Then
                        mUserPassword = lti.ItemValue
                    Else
                        mUserPassword = ""
                    End If

                    strlookupcode = MCONST_LOOKUPKEY_FTPSITE
                    lti = ltsmain.GetSingleItem(di.SelectedDahs_SiteID, strlookupcode, False, "")
                    If lti IsNot Nothing Then
                        mftpSite = lti.ItemValue
                    Else
                        mftpSite = ""
                    End If

                    strlookupcode = MCONST_LOOKUPKEY_FTPDIR
                    lti = ltsmain.GetSingleItem(di.SelectedDahs_SiteID, strlookupcode, False, "")
                    If lti IsNot Nothing Then
                        mftpDir = lti.ItemValue
                    Else
                        mftpDir = ""
                    End If

                    strlookupcode = MCONST_LOOKUPKEY_FILEPREFIX
                    lti = ltsmain.GetSingleItem(di.SelectedDahs_SiteID, strlookupcode, False, "")
                    If lti IsNot Nothing Then
                        mFileNamePrefix = lti.ItemValue
                    Else
                        mFileNamePrefix = ""
                    End If
                Else
                    ' Only this branch shows a box, and only when running interactively; the other
                    ' fallback paths log or stay silent.
                    If Not mSuppressMsgBox Then
                        MsgBox("Unable to determine SYBENO FTP settings. [SYBENOFTP-0006]", MsgBoxStyle.Exclamation)
                    End If
                    mftpSite = ""
                    mftpDir = ""
                    mSiteName = ""
                    mUserName = "anonymous"
                    mUserPassword = ""
                    mFileNamePrefix = ""
                End If
            Catch ex As Exception
                LogAndMessage(ex.Message + " [SYBENOFTP-0007]", Drawing.Color.Red)
                mftpSite = ""
                mftpDir = ""
                mSiteName = ""
                mUserName = "anonymous"
                mUserPassword = ""
                mFileNamePrefix = ""
            Finally
                ltsmain = Nothing
            End Try
        Else
            mftpSite = ""
            mftpDir = ""
            mSiteName = ""
            mUserName = "anonymous"
            mUserPassword = ""
            mFileNamePrefix = ""
        End If

        ' Runs on every path, so the log always records the settings that the listing and upload
        ' will use.
        WriteFtpSettingsToLog("SYBENOFTP-0009")

    End Sub

    ''' <summary>
    ''' Lists the directory and keeps the names that parse as SYBENO files into mftpFiles and
    ''' mftpFilesToShow. Returns False only when an exception occurs, and in that case both lists
    ''' are left empty rather than Nothing.
    ''' </summary>
    Private Function BrowseFTPSite(ByVal ftpsite As String, ByVal ftpdirectory As String, ByVal username As String, ByVal userpassword As String) As Boolean
        Dim blnOK As Boolean = True
        ' Files dated earlier than three months before today are kept for the duplicate check but
        ' are not shown.
        Dim dateStartOfListing As Date = Now.Date.AddMonths(-3)
        Dim request As System.Net.FtpWebRequest = Nothing
        Dim response As System.Net.FtpWebResponse = Nothing
        Dim ftpStream As System.IO.Stream = Nothing
        Dim sr As System.IO.StreamReader = Nothing
        Try
            ' With an empty directory the site address is used alone; otherwise it is joined as
            ' site/directory.
            If String.IsNullOrEmpty(ftpdirectory) Then
                request = CType(System.Net.FtpWebRequest.Create(ftpsite), System.Net.FtpWebRequest)
            Else
                request = CType(System.Net.FtpWebRequest.Create(ftpsite & "/" & ftpdirectory), System.Net.FtpWebRequest)
            End If
            ' ListDirectory returns bare file names, one per line, which suits the name parser
            ' below.
            request.Method = System.Net.WebRequestMethods.Ftp.ListDirectory
            request.Credentials = New System.Net.NetworkCredential(username, userpassword)
            ' Created after the request is built, but the Catch also recreates them, so callers
            ' never see Nothing.
            mftpFiles = New List(Of String)
            mftpFilesToShow = New SortedList(Of Date, String)
            response = TryCast(request.GetResponse(), System.Net.FtpWebResponse)
            If response IsNot Nothing Then
                ftpStream = response.GetResponseStream()
                sr = New System.IO.StreamReader(ftpStream)
                Dim line As String
                Dim linein As String
                Dim dtmforsybenofile As Nullable(Of Date)
                Do Until sr.EndOfStream
                    line = sr.ReadLine
                    ' The upper-cased name is used for matching; the original is kept for display
                    ' and for download, whose path may be case-sensitive.
                    linein = line.ToUpper
                    dtmforsybenofile = DateForSYBENOData(linein, mFileNamePrefix)
                    If dtmforsybenofile IsNot Nothing Then
                        mftpFiles.Add(linein)
                        If dtmforsybenofile.Value >= dateStartOfListing Then
                            ' The indexer, unlike Add, replaces an existing date, so two files
                            ' with the same date cannot throw here.
                            mftpFilesToShow(dtmforsybenofile.Value) = line
                        End If
                    End If
                Loop
            End If
        Catch ex As Exception
            LogAndMessage(ex.Message + " [SYBENOFTP-0016]", Drawing.Color.Red)
            mftpFiles = New List(Of String)
            mftpFilesToShow = New SortedList(Of Date, String)
            blnOK = False
        Finally
            ' Closing the stream and response releases the FTP connection on both the success and
            ' the failure path.
            If ftpStream IsNot Nothing Then
                ftpStream.Close()
            End If
            If response IsNot Nothing Then
                response.Close()
            End If
            request = Nothing
        End Try
        Return blnOK
    End Function

    ''' <summary>
    ''' Downloads one file as text. Returns Nothing on any exception, which both callers check
    ''' before opening the viewer.
    ''' </summary>
    Private Function ReadFTPFile(ByVal ftpsite As String, ByVal ftpdirectory As String, ByVal filename As String, ByVal username As String, ByVal userpassword As String) As String
        Dim res As String = Nothing
        Dim request As System.Net.FtpWebRequest = Nothing
        Dim response As System.Net.FtpWebResponse = Nothing
        Dim ftpStream As System.IO.Stream = Nothing
        Dim sr As System.IO.StreamReader = Nothing
        Try
            If String.IsNullOrEmpty(ftpdirectory) Then
                request = CType(System.Net.FtpWebRequest.Create(ftpsite & "/" & filename), System.Net.FtpWebRequest)
            Else
                request = CType(System.Net.FtpWebRequest.Create(ftpsite & "/" & ftpdirectory & "/" & filename), System.Net.FtpWebRequest)
            End If
            request.Method = System.Net.WebRequestMethods.Ftp.DownloadFile
            request.Credentials = New System.Net.NetworkCredential(username, userpassword)
            response = TryCast(request.GetResponse(), System.Net.FtpWebResponse)
            If response IsNot Nothing Then
                ftpStream = response.GetResponseStream()
                sr = New System.IO.StreamReader(ftpStream)
                res = sr.ReadToEnd()
            End If
        Catch ex As Exception
            ' Errors are logged only when the message window exists, so in automatic mode this
            ' failure leaves no log line.
            If mMessageWindow IsNot Nothing Then
                LogAndMessage(ex.Message + " [SYBENOFTP-0017]", Drawing.Color.Red)
            End If
            res = Nothing
        Finally
            If sr IsNot Nothing Then
                sr.Close()
            End If
            If response IsNot Nothing Then
                response.Close()
            End If
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Deletes one file. The DELETE command is sent by GetResponse, and a server rejection surfaces
    ''' as an exception, which gives False.
    ''' </summary>
    Private Function DeleteFTPFile(ByVal ftpsite As String, ByVal ftpdirectory As String, ByVal filename As String, ByVal username As String, ByVal userpassword As String) As Boolean
        Dim blnOK As Boolean = True
        Dim request As System.Net.FtpWebRequest = Nothing
        Dim response As System.Net.FtpWebResponse = Nothing
        Try
            If String.IsNullOrEmpty(ftpdirectory) Then
                request = CType(System.Net.FtpWebRequest.Create(ftpsite & "/" & filename), System.Net.FtpWebRequest)
            Else
                request = CType(System.Net.FtpWebRequest.Create(ftpsite & "/" & ftpdirectory & "/" & filename), System.Net.FtpWebRequest)
            End If
            request.Method = System.Net.WebRequestMethods.Ftp.DeleteFile
            request.Credentials = New System.Net.NetworkCredential(username, userpassword)
            response = TryCast(request.GetResponse(), System.Net.FtpWebResponse)
        Catch ex As Exception
            If mMessageWindow IsNot Nothing Then
                LogAndMessage(ex.Message + " [SYBENOFTP-0018]", Drawing.Color.Red)
            End If
            blnOK = False
        Finally
            If response IsNot Nothing Then
                response.Close()
            End If
        End Try
        Return blnOK
    End Function

    ''' <summary>
    ''' Uploads the text as UTF-8. The request stream must be written and closed before GetResponse,
    ''' which completes the upload. Returns False on any exception.
    ''' </summary>
    Private Function CreateFTPFile(ByVal ftpsite As String, ByVal ftpdirectory As String, ByVal filename As String, ByRef filedata As String, ByVal username As String, ByVal userpassword As String) As Boolean
        Dim blnOK As Boolean = True
        Dim request As System.Net.FtpWebRequest = Nothing
        Dim request_stream As System.IO.Stream = Nothing
        Dim response As System.Net.FtpWebResponse = Nothing
        Dim sr As System.IO.StringReader = Nothing
        Try
            If String.IsNullOrEmpty(ftpdirectory) Then
                request = CType(System.Net.WebRequest.Create(ftpsite & "/" & filename), System.Net.FtpWebRequest)
            Else
                request = CType(System.Net.WebRequest.Create(ftpsite & "/" & ftpdirectory & "/" & filename), System.Net.FtpWebRequest)
            End If
            request.Method = Net.WebRequestMethods.Ftp.UploadFile
            request.Credentials = New System.Net.NetworkCredential(username, userpassword)
            sr = New System.IO.StringReader(filedata)
            Dim buffer As Byte()
            Dim utf8 As New System.Text.UTF8Encoding
            ' The text is converted to bytes in one piece, so the whole file is held in memory
            ' twice during the upload.
            buffer = utf8.GetBytes(sr.ReadToEnd())
            sr.Close()
            request_stream = request.GetRequestStream
            request_stream.Write(buffer, 0, buffer.Length)
            request_stream.Close()
            response = TryCast(request.GetResponse(), System.Net.FtpWebResponse)
        Catch ex As Exception
            If mMessageWindow IsNot Nothing Then
                LogAndMessage(ex.Message + " [SYBENOFTP-0019]", Drawing.Color.Red)
            End If
            blnOK = False
        Finally
            If request_stream IsNot Nothing Then
                request_stream.Close()
            End If
            If response IsNot Nothing Then
                response.Close()
            End If
        End Try
        Return blnOK
    End Function

    ''' <summary>
    ''' Sets the column header to the listed location and fills the view from mftpFilesToShow,
    ''' newest first.
    ''' </summary>
    Private Sub LoadListView(ByVal ftpsite As String, ByVal ftpdirectory As String)
        If String.IsNullOrEmpty(ftpdirectory) Then
            lstvFiles.Columns(0).Text = "SYBENO files for " & ftpsite
        Else
            lstvFiles.Columns(0).Text = "SYBENO files for " & ftpsite & "/" & ftpdirectory
        End If
        lstvFiles.Items.Clear()
        ' The SortedList keeps its dates ascending, so walking backwards puts the newest file at
        ' the top.
        For intx As Integer = mftpFilesToShow.Values.Count - 1 To 0 Step -1
            lstvFiles.Items.Add(mftpFilesToShow.Values.Item(intx))
        Next
        ' After Clear nothing is selected, so this disables View until the user picks a file.
        cmdView.Enabled = (lstvFiles.SelectedItems.Count > 0)
    End Sub

    ''' <summary>
    ''' Returns the date encoded in a name of the form PREFIX_YYYYMMDD.CSV, or Nothing when the name
    ''' does not match. The caller must pass the name upper-cased, because the prefix is upper-cased
    ''' here before comparing.
    ''' </summary>
    Private Function DateForSYBENOData(ByVal filename As String, ByVal fileNamePrefix As String) As Nullable(Of Date)
        Dim dT As Nullable(Of Date)
        dT = Nothing
        If filename.StartsWith(fileNamePrefix.ToUpper & "_") AndAlso filename.EndsWith(".CSV") Then
            Dim dtck As String
            ' Replace removes every occurrence of the prefix and underscore, not just the leading
            ' one. For "ABC_" followed by eight digits and ".CSV", the remainder is the digits
            ' plus ".CSV".
            dtck = filename.Replace(fileNamePrefix.ToUpper & "_", "")
            ' Keeps the first eight characters, dropping ".CSV" in the example above. A shorter
            ' remainder stays as it is and then fails the checks below.
            If dtck.Length > 8 Then
                dtck = dtck.Substring(0, 8)
            End If
            ' The numeric check and the YYYYMMDD validity check both run before the DateTime is
            ' built, so an impossible month or day never reaches the constructor.
            If IsNumeric(dtck) = True Then
                If EDSModule.IS_YYYYMMDD_STR_CheckingOnly(dtck) = True Then
                    dT = New DateTime(CInt(dtck.Substring(0, 4)), CInt(dtck.Substring(4, 2)), CInt(dtck.Substring(6, 2)))
                End If
            End If
        End If
        Return dT
    End Function

    ''' <summary>
    ''' Builds the upload name with the year zero-padded to four digits and the month and day to
    ''' two. For prefix "ABC", month 3 and day 5 appear as "ABC_yyyy0305.csv". Submit compares this
    ''' name, upper-cased, with the listing.
    ''' </summary>
    Private Function FileNameForSYBENO(ByVal fileNamePrefix As String, ByVal datadate As Date) As String
        Return String.Format("{0}_{1:0000}{2:00}{3:00}.csv", fileNamePrefix, datadate.Year, datadate.Month, datadate.Day)
    End Function

    ''' <summary>
    ''' Moves the date picker to the selected file's date, so a following Submit or Create csv works
    ''' on that day.
    ''' </summary>
    Private Sub lstvFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstvFiles.Click
        Dim strfile As String
        If lstvFiles.SelectedItems.Count > 0 Then
            strfile = lstvFiles.SelectedItems(0).SubItems(0).Text
            cmdView.Enabled = True
        Else
            cmdView.Enabled = False
            Exit Sub
        End If
        ' Names in the view were added only after their upper-cased form parsed with this same
        ' prefix, and changing the settings reloads the view, so a date is present here.
        dtmPicker.Value = DateForSYBENOData(strfile.ToUpper, mFileNamePrefix).Value
    End Sub

    ''' <summary>
    ''' Does what a click does and also downloads the file and shows it in the viewer. A download
    ''' failure is reported both in the log and in a box.
    ''' </summary>
    Private Sub lstvFiles_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstvFiles.DoubleClick
        Dim strfilecontents As String
        Dim strfile As String
        If lstvFiles.SelectedItems.Count > 0 Then
            strfile = lstvFiles.SelectedItems(0).SubItems(0).Text
            cmdView.Enabled = True
        Else
            cmdView.Enabled = False
            Exit Sub
        End If
        strfilecontents = ReadFTPFile(mftpSite, mftpDir, strfile, mUserName, mUserPassword)
        dtmPicker.Value = DateForSYBENOData(strfile.ToUpper, mFileNamePrefix).Value
        If strfilecontents Is Nothing Then
            LogAndMessage(String.Format("Error reading file '{0}'. [SYBENOFTP-0020]", strfile))
            MsgBox(String.Format("Error reading file '{0}'. [SYBENOFTP-0021]", strfile))
        Else
            ShowViewer(strfile, strfilecontents)
        End If
    End Sub

    ''' <summary>
    ''' Same download and display as a double-click, without changing the date picker.
    ''' </summary>
    Private Sub cmdView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdView.Click
        Dim strfilecontents As String
        If lstvFiles.SelectedItems.Count > 0 Then
            Dim strfile As String = lstvFiles.SelectedItems(0).SubItems(0).Text
            strfilecontents = ReadFTPFile(mftpSite, mftpDir, strfile, mUserName, mUserPassword)
            If strfilecontents Is Nothing Then
                LogAndMessage(String.Format("Error reading file '{0}'. [SYBENOFTP-0022]", strfile))
                MsgBox(String.Format("Error reading file '{0}'. [SYBENOFTP-0023]", strfile))
            Else
                ShowViewer(strfile, strfilecontents)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the viewer modally, so the main form waits until it is closed.
    ''' </summary>
    Private Sub ShowViewer(ByVal title As String, ByVal content As String)
        Dim frm As frmViewer = New frmViewer
        frm.Text = title
        frm.RichTextBox1.Text = content
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Builds the SYBENO CSV text for one day: a SITE line, a column header, then one row per
    ''' parameter value. Without a DI or a parameter map, only the two header lines are returned.
    ''' </summary>
    Private Function GetSYBENOFileContents(ByVal site As String, ByVal reportDate As Date, ByVal di As Lantarel.Common.CedarAxBridge.DIWrapper, ByVal pids As Dictionary(Of Integer, SYBENOParameterArguments)) As String
        Dim dpaData As Lantarel.Common.General.IDPA
        Dim sb As New System.Text.StringBuilder
        Dim intPid As Integer
        Dim datestr As String
        Dim pidstr As String
        Dim intFlagCharLength As Integer
        Dim blncommaseperated As Boolean
        Dim intinterval As Integer
        Dim valueAndFlag As String
        Dim value As String
        Dim flag As String

        ' The date is formatted month-day-year to match the DATE(mm-dd-yyyy) column in the header,
        ' for example "03-05-" followed by the four-digit year.
        datestr = String.Format("{0:00}-{1:00}-{2:0000}", reportDate.Month, reportDate.Day, reportDate.Year)
        dpaData = Nothing
        pidstr = ""
        blncommaseperated = True
        intinterval = 0
        valueAndFlag = ""
        value = ""
        flag = ""
        sb.AppendLine(String.Format("SITE={0}", site))
        sb.AppendLine("#PARAMETER,DATE(mm-dd-yyyy),HOUR,VALUE,FLAG")
        If di IsNot Nothing AndAlso pids IsNot Nothing Then
            ' The parameter cache is flushed first, so a resubmission reads current values and not
            ' cached ones.
            di.Params_FlushCache()
            For Each intPid In pids.Keys

                pidstr = pids(intPid).SYBENOParamName
                blncommaseperated = pids(intPid).ValueFlagCommaSeperated
                intinterval = pids(intPid).Interval
                ' An interval of 86400 seconds requests one value for the day; any other interval
                ' requests 24 values starting at midnight of the report date.
                If intinterval = 86400 Then 'daily reading
                    dpaData = di.Param_GetDPA_StringMC(intPid, reportDate.Date, 1, Lantarel.Common.General.TimeInterval.OneHour, "")
                Else 'hourly
                    dpaData = di.Param_GetDPA_StringMC(intPid, reportDate.Date, 24, Lantarel.Common.General.TimeInterval.OneHour, "")
                End If

                ' The loop index is written as the HOUR column, so a daily parameter produces a
                ' single row with hour "00". Hourly rows run from "00" to "23".
                For intHour As Integer = 0 To dpaData.Count - 1 Step 1
                    valueAndFlag = dpaData.GetValue(intHour).ToString()
                    ' The stored string already holds "value,flag", so writing it unchanged fills
                    ' both the VALUE and FLAG columns.
                    If blncommaseperated Then
                        'value and flag has been seperated with a comma.
                        sb.AppendLine(String.Format("{0},{1},{2:00},{3}", pidstr, datestr, intHour, valueAndFlag))
                    Else
                        'value and flag is one continuious string
                        'put in flag last.
                        If String.IsNullOrEmpty(valueAndFlag) = False Then
                            ' The last character is taken as the flag and the rest as the value.
                            ' For example "12.3A" becomes value "12.3" and flag "A", giving the
                            ' row "NAME,mm-dd-yyyy,05,12.3,A" for hour 5.
                            intFlagCharLength = valueAndFlag.Length
                            flag = valueAndFlag.Substring(intFlagCharLength - 1).Trim
                            value = valueAndFlag.Substring(0, intFlagCharLength - 1).Trim
                        Else
                            ' An empty reading still writes a row, with blank value and flag, so
                            ' every hour appears in the file.
                            flag = ""
                            value = ""
                        End If
                        sb.AppendLine(String.Format("{0},{1},{2:00},{3},{4}", pidstr, datestr, intHour, value, flag))
                    End If
                Next
            Next
        End If
        Return sb.ToString
    End Function

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Switches to another DAHS: disposes the old DI, creates a new one, reloads the settings, and
    ''' lists the site again. This menu is disabled when the string-server wrapper failed, so
    ''' mSSWrapper is set whenever the menu runs.
    ''' </summary>
    Private Sub ChangeDAHSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeDAHSToolStripMenuItem.Click
        Dim defaultdahsid As Integer = 1
        Dim intDahsId As Integer = defaultdahsid
        ' The user is offered DAHS id 1 as the default. Declining leaves the current DI and
        ' settings unchanged.
        If mSSWrapper.GetDahsIDFromUser(defaultdahsid, intDahsId) Then
            If mDIWrapper IsNot Nothing Then
                mDIWrapper.Dispose()
            End If
            mDIWrapper = New Lantarel.Common.CedarAxBridge.DIWrapper(intDahsId, _
                "SYBENO FTP", Lantarel.Common.CedarAxBridge.COMWrapperVersion.CemsLTS1)
            If mDIWrapper.SetupIsOK = False Then
                MsgBox("Error in loading DI. [SYBENOFTP-0024]", MsgBoxStyle.Critical)
                cmdSubmitFTP.Enabled = False
                mDIWrapper = Nothing
            Else
                ' Re-enables submit, which an earlier failed load may have disabled.
                cmdSubmitFTP.Enabled = True
            End If
            SetModulars(mDIWrapper)
        End If
        ' The listing and view are refreshed even when the user declined, using the settings
        ' already in the fields.
        BrowseFTPSite(mftpSite, mftpDir, mUserName, mUserPassword)
        LoadListView(mftpSite, mftpDir)
    End Sub

    ''' <summary>
    ''' When the settings screen returns True, each of the six field values is saved under its
    ''' lookup key for the selected site, and the site is then listed again.
    ''' </summary>
    Private Sub SettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsToolStripMenuItem.Click
        If SYBENOFTPSettings.ShowSettingsScreen(mSiteName, mUserName, mUserPassword, _
                       mftpSite, mftpDir, mFileNamePrefix) Then

            Me.Cursor = Windows.Forms.Cursors.WaitCursor
            Dim ltsmain As Lantarel.Common.CedarAxBridge.LTSMainWrapper = Nothing

            Try
                Dim strlookupcode As String = ""
                Dim blndodatabase As Boolean = False
                Dim lti As Lantarel.Common.CedarAxBridge.LTSItemRecord = Nothing
                ltsmain = New Lantarel.Common.CedarAxBridge.LTSMainWrapper(Lantarel.Common.CedarAxBridge.COMWrapperVersion.CemsLTS1)
                ' AndAlso skips SetupSiteID when there is no DI, so the Nothing wrapper is never
                ' dereferenced.
                blndodatabase = (mDIWrapper IsNot Nothing AndAlso _
                                 ltsmain.SetupSiteID(mDIWrapper.SelectedDahs_SiteID, _
                                                  mDIWrapper.SelectedDahs_ConfigConnection, _
                                                  mDIWrapper.SelectedDahs_AlarmConnection, _
                                                  mDIWrapper.SelectedDahs_DataConnection, _
                                                  mDIWrapper.SelectedDahs_DataShortTermConnection, _
                                                  mDIWrapper.SelectedDahs_RealtimeConnection))
                If blndodatabase Then
                    strlookupcode = MCONST_LOOKUPKEY_SITENAME
                    lti = ltsmain.GetSingleItem(mDIWrapper.SelectedDahs_SiteID, strlookupcode, False, "")
                    ' Each key follows the same pattern: update the existing item, or create one
                    ' with its name, site id and description, then save it.
                    If lti IsNot Nothing Then
                        lti.ItemValue = mSiteName
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    Else
                        lti = ltsmain.CreateItem(strlookupcode)
                        lti.SiteID = mDIWrapper.SelectedDahs_SiteID
                        lti.ItemValue = mSiteName
                        lti.ItemName = strlookupcode
                        lti.ItemDescription = "SYBENO reporting site name"
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    End If

                    strlookupcode = MCONST_LOOKUPKEY_USERNAME
                    lti = ltsmain.GetSingleItem(mDIWrapper.SelectedDahs_SiteID, strlookupcode, False, "")
                    If lti IsNot Nothing Then
                        lti.ItemValue = mUserName
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    Else
                        lti = ltsmain.CreateItem(strlookupcode)
                        lti.SiteID = mDIWrapper.SelectedDahs_SiteID
                        lti.ItemValue = mUserName
                        lti.ItemName = strlookupcode
                        lti.ItemDescription = "SYBENO FTP site log in name"
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    End If

                    strlookupcode = MCONST_LOOKUPKEY_USERPASSWORD
                    lti = ltsmain.GetSingleItem(mDIWrapper.SelectedDahs_SiteID, strlookupcode, False, "")
                    If lti IsNot Nothing Then
                        lti.ItemValue = mUserPassword
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    Else
                        lti = ltsmain.CreateItem(strlookupcode)
                        lti.SiteID = mDIWrapper.SelectedDahs_SiteID
                        lti.ItemValue = mUserPassword
                        lti.ItemName = strlookupcode
                        lti.ItemDescription = "SYBENO FTP site log in password"
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    End If

                    strlookupcode = MCONST_LOOKUPKEY_FTPSITE
                    lti = ltsmain.GetSingleItem(mDIWrapper.SelectedDahs_SiteID, strlookupcode, False, "")
                    If lti IsNot Nothing Then
                        lti.ItemValue = mftpSite
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    Else
                        lti = ltsmain.CreateItem(strlookupcode)
                        lti.SiteID = mDIWrapper.SelectedDahs_SiteID
                        lti.ItemValue = mftpSite
                        lti.ItemName = strlookupcode
                        lti.ItemDescription = "SYBENO FTP site"
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    End If

                    strlookupcode = MCONST_LOOKUPKEY_FTPDIR
                    lti = ltsmain.GetSingleItem(mDIWrapper.SelectedDahs_SiteID, strlookupcode, False, "")
                    If lti IsNot Nothing Then
                        lti.ItemValue = mftpDir
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    Else
                        lti = ltsmain.CreateItem(strlookupcode)
                        lti.SiteID = mDIWrapper.SelectedDahs_SiteID
                        lti.ItemValue = mftpDir
                        lti.ItemName = strlookupcode
                        lti.ItemDescription = "SYBENO FTP site directory"
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    End If

                    strlookupcode = MCONST_LOOKUPKEY_FILEPREFIX
                    lti = ltsmain.GetSingleItem(mDIWrapper.SelectedDahs_SiteID, strlookupcode, False, "")
                    If lti IsNot Nothing Then
                        lti.ItemValue = mFileNamePrefix
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    Else
                        lti = ltsmain.CreateItem(strlookupcode)
                        lti.SiteID = mDIWrapper.SelectedDahs_SiteID
                        lti.ItemValue = mFileNamePrefix
                        lti.ItemName = strlookupcode
                        lti.ItemDescription = "SYBENO File name prefix (site name)"
                        ltsmain.SaveItem(mDIWrapper.SelectedDahs_SiteID, lti, True)
                    End If

                Else
                    ' This box is not guarded by mSuppressMsgBox, but the settings menu is only
                    ' reachable interactively.
                    MsgBox("Unable to save SYBENO FTP settings. [SYBENOFTP-0025]", MsgBoxStyle.Exclamation)
                End If
            Catch ex As Exception
                If mMessageWindow IsNot Nothing Then
                    LogAndMessage(ex.Message + " [SYBENOFTP-0026]", Drawing.Color.Red)
                End If
            Finally
                ltsmain = Nothing
                Me.Cursor = Windows.Forms.Cursors.Default
            End Try
            ' Runs even when saving failed, so the listing uses whatever values the fields now
            ' hold.
            WriteFtpSettingsToLog("SYBENOFTP-0008")
            BrowseFTPSite(mftpSite, mftpDir, mUserName, mUserPassword)
            LoadListView(mftpSite, mftpDir)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the single column a little narrower than the list view, so it fills the width as the
    ''' form resizes.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ColumnHeader1.Width = lstvFiles.Width - 6
    End Sub

    ''' <summary>
    ''' The message window is created only in interactive mode, which is the only mode in which this
    ''' menu can be used.
    ''' </summary>
    Private Sub MessagesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MessagesToolStripMenuItem.Click
        mMessageWindow.Show()
    End Sub

    ''' <summary>
    ''' Uploads the file for the picked date. An existing file is deleted first only if the user
    ''' agrees; automatic runs never delete. Every exit path restores the cursor and re-enables the
    ''' button.
    ''' </summary>
    Private Sub cmdSubmitFTP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSubmitFTP.Click
        ' Disabled for the duration, so a second click cannot start a parallel upload.
        cmdSubmitFTP.Enabled = False
        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        Dim reportDate As Date = dtmPicker.Value
        Dim sybenoFilename As String = FileNameForSYBENO(mFileNamePrefix, reportDate)
        Dim sybenoFileContents As String
        sybenoFileContents = ""

        ' mftpFiles holds upper-cased names, so the generated name is upper-cased too. A file
        ' outside the three-month display window still counts as existing.
        If mftpFiles.Contains(sybenoFilename.ToUpper) Then
            Dim msgresult As MsgBoxResult
            If mSuppressMsgBox Then
                ' Automatic mode answers No, so an existing file is never overwritten unattended;
                ' the run ends with an alarm instead.
                msgresult = MsgBoxResult.No
            Else
                msgresult = MsgBox("Delete existing file?", MsgBoxStyle.YesNo)
            End If

            If msgresult = MsgBoxResult.Yes Then
                If Not DeleteFTPFile(mftpSite, mftpDir, sybenoFilename, mUserName, mUserPassword) Then
                    ' This box is not guarded by mSuppressMsgBox, but it is reachable only after a
                    ' Yes, which only an interactive user can give.
                    MsgBox(String.Format("Error deleting file '{0}'. [SYBENOFTP-0027]", sybenoFilename))
                    cmdSubmitFTP.Enabled = True
                    Me.Cursor = Windows.Forms.Cursors.Default
                    Exit Sub
                End If
            Else
                ' The same text goes to the DI alarms, when a DI exists, and to the log line built
                ' below.
                Dim strmsg As String = String.Format("Did not submit SYBENO FTP data for '{0}'; did not delete existing file", reportDate.ToShortDateString)
                If mDIWrapper IsNot Nothing Then
                    mDIWrapper.WriteMessageToAlarms(Date.Now, strmsg, _
                              "DAS", Lantarel.Common.CedarAxBridge.C5AlarmSeverityEnum.CheckLog, _
                              "", "SYBENOFTP-0001")
                End If
                cmdSubmitFTP.Enabled = True
                Me.Cursor = Windows.Forms.Cursors.Default
                ' The log line mirrors the alarm, for example "ALARM: DAS; CheckLog; <message>
                ' [SYBENOFTP-0001]", so it can be found in the log even without a DI.
                Dim strcheckmessage As String = String.Format("ALARM: DAS; {0}; {1} [{2}]", _
                                           Lantarel.Common.CedarAxBridge.C5AlarmSeverityEnum.CheckLog.ToString, _
                                           strmsg, "SYBENOFTP-0001")
                LogAndMessage(strcheckmessage)
                Exit Sub
            End If


        End If

        ' With no DI the contents are just the SITE and header lines, and that file is still
        ' uploaded.
        sybenoFileContents = GetSYBENOFileContents(mSiteName, reportDate, mDIWrapper, mSYBENOPIDs)
        If CreateFTPFile(mftpSite, mftpDir, sybenoFilename, sybenoFileContents, mUserName, mUserPassword) Then
            ' A success alarm is written only in automatic mode; interactive users see the new
            ' file in the refreshed list.
            If mSuppressMsgBox AndAlso mDIWrapper IsNot Nothing Then
                mDIWrapper.WriteMessageToAlarms(Date.Now, String.Format("Successfully submitted SYBENO FTP data for '{0}'", reportDate.ToShortDateString), _
                          "DAS", Lantarel.Common.CedarAxBridge.C5AlarmSeverityEnum.Notice, _
                          "", "SYBENOFTP-0002")
            End If
            ' The site is listed again, so mftpFiles now contains the new name and a repeat submit
            ' for the same day asks about deleting it.
            BrowseFTPSite(mftpSite, mftpDir, mUserName, mUserPassword)
            LoadListView(mftpSite, mftpDir)
        Else
            If Not mSuppressMsgBox Then
                MsgBox(String.Format("Error creating file '{0}'. [SYBENOFTP-0028]", sybenoFilename))
            Else
                ' In automatic mode, failure is reported through the DI alarms and the log rather
                ' than a box.
                Dim strmsg As String = String.Format("Error submitting SYBENO FTP data for '{0}'", reportDate.ToShortDateString)
                If mDIWrapper IsNot Nothing Then
                    mDIWrapper.WriteMessageToAlarms(Date.Now, strmsg, _
                              "DAS", Lantarel.Common.CedarAxBridge.C5AlarmSeverityEnum.CheckLog, _
                              "", "SYBENOFTP-0003")
                End If
                Dim strcheckmessage As String = String.Format("ALARM: DAS; {0}; {1} [{2}]", _
                                           Lantarel.Common.CedarAxBridge.C5AlarmSeverityEnum.CheckLog.ToString, _
                                           strmsg, "SYBENOFTP-0003")
                LogAndMessage(strcheckmessage)
            End If
        End If
        Me.Cursor = Windows.Forms.Cursors.Default
        cmdSubmitFTP.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes the same content that would be uploaded to a local file the user picks. The suggested
    ''' name is the upload name, and cancelling the dialog does nothing.
    ''' </summary>
    Private Sub cmdCreateCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreateCSV.Click
        Dim reportDate As Date = dtmPicker.Value
        Dim sybenoFilename As String = FileNameForSYBENO(mFileNamePrefix, reportDate)
        Dim sybenoFileContents As String
        sybenoFileContents = ""

        SaveFileDialog1.DefaultExt = ".csv"
        SaveFileDialog1.Filter = "csv files|*.csv|All Files|*.*"
        SaveFileDialog1.FileName = sybenoFilename
        If SaveFileDialog1.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            sybenoFilename = SaveFileDialog1.FileName
            cmdCreateCSV.Enabled = False
            Me.Cursor = Windows.Forms.Cursors.WaitCursor

            ' The contents are built from the date picked before the dialog opened, whatever file
            ' name the user typed.
            sybenoFileContents = GetSYBENOFileContents(mSiteName, reportDate, mDIWrapper, mSYBENOPIDs)
            Dim sw As System.IO.StreamWriter = Nothing
            Try
                ' StreamWriter writes UTF-8 by default, matching the encoding used for the FTP
                ' upload.
                sw = New System.IO.StreamWriter(sybenoFilename, False) 'the false is for appending. no appending here
                sw.Write(sybenoFileContents)
            Catch ex As Exception
                If mMessageWindow IsNot Nothing Then
                    LogAndMessage(ex.Message + " [SYBENOFTP-0029]", Drawing.Color.Red)
                End If
                If Not mSuppressMsgBox Then
                    MsgBox(String.Format("Error creating file '{0}'. [SYBENOFTP-0030]", sybenoFilename))
                End If
            Finally
                ' The writer is closed whether or not writing failed, and the button and cursor
                ' are restored in every case.
                If sw IsNot Nothing Then
                    sw.Close()
                End If
                sw = Nothing
                Me.Cursor = Windows.Forms.Cursors.Default
                cmdCreateCSV.Enabled = True
            End Try

        End If
    End Sub

End Class
