Imports System.Web.SessionState
Imports System.IO
Imports Lantarel.C6.DBIL.F40
Imports Lantarel.C6.Messages.F40

''' <summary>
''' Shared fields hold state for the whole application, so every request sees the site configuration
''' and database layer that Application_Start builds once.
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication
    Private Shared mDahsIniInfo As ZZDahsIniMain
    Private Shared mDBILMain As DBILMain
    Private Shared mMainSiteID As String    ' This is the DAHS that is considered the Primary (the one everyone loads first, stuff like that)
    Public Shared ReadOnly Property DahsIniInfo() As ZZDahsIniMain
        Get
            Return mDahsIniInfo
        End Get
    End Property
    Public Shared ReadOnly Property DBILMain() As DBILMain
        Get
            Return mDBILMain
        End Get
    End Property

    ''' <summary>
    ''' Holds the logs folder of the last site that set up successfully, so with several sites the
    ''' log goes to that site's folder. It stays Nothing if no site succeeded, and then no log is
    ''' written at all.
    ''' </summary>
    Private Shared mLogsFolder As String
    ''' <summary>
    ''' Messages raised before StartLog runs are dropped, because WriteToLog does nothing while no
    ''' log object exists.
    ''' </summary>
    Public Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        mLogsFolder = Nothing

        ' Start logging:
        AddHandler MessageRaising.LantarelMessage, AddressOf MessageHandler

        ' Fire up database:
        mDahsIniInfo = New ZZDahsIniMain
        Dim iniRead As Boolean = mDahsIniInfo.ReadCedarINI3(AppCategoryForProcessorAffinityEnum.NotApplicable, True, True)
        Debug.Assert(iniRead, "C6RWS-0030: Cannot read INI file")

        mDBILMain = New DBILMain(AppDomain.CurrentDomain.SetupInformation.ApplicationName)
        Dim processedSiteIDs As New List(Of String) ' This is to make sure we only record a site once.
        For Each Entry As ZZDahsIniEntry In mDahsIniInfo.DahsEntries
            ' IndexOf compares case-sensitively, so IDs that differ only in letter case are set up
            ' as separate sites.
            If processedSiteIDs.IndexOf(Entry.SiteID) < 0 Then
                ' Site ID needs to be processed.

                ' We can do all sites, but not bad to try to ignore unconfigured site:
                Dim mini As ZZDahsIniMain = Nothing
                If mDahsIniInfo.ChooseDahs4GetNewInstanceWithSingleDahsInfo(Entry.SiteID, True, True, mini) Then
                    ' Need to remember the main DAHS for some record keeping!
                    If String.IsNullOrWhiteSpace(mMainSiteID) Then
                        ' The first site to succeed, in DahsEntries order, becomes primary.
                        mMainSiteID = Entry.SiteID
                    End If

                    ' An ID is recorded only after its lookup succeeds, so a later duplicate entry
                    ' for a site that failed is tried again.
                    processedSiteIDs.Add(Entry.SiteID)
                    ' Succeeded in getting "mini" DAHS info.
                    mDBILMain.SetupSiteID(mini.SiteID,
                                          mini.SqlConnectionString_Config,
                                          mini.SqlConnectionString_Alarms,
                                          mini.SqlConnectionString_Data,
                                          mini.SqlConnectionString_DataShortTerm,
                                          mini.SqlConnectionString_Realtime)

                    ' Remember the logs folder:
                    mLogsFolder = mini.CedarLogsDir

                    ' Now we can let the IniMain go: 
                    mini = Nothing
                End If
            End If
        Next
        ' Logging starts after we know where to put the log, which must happen after the 
        ' first chance to get CEDAR ini info, which happens after support objects have been
        ' created:

        ' Time to start the log file, since the CEDAR folder for log seems to be known by now:
        StartLog()
    End Sub
    Public Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs when the session starts
    End Sub

    Public Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs at the beginning of each request
    End Sub

    Public Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs upon attempting to authenticate the use
    End Sub

    Public Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs when an error occurs
    End Sub

    Public Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs when the session ends
    End Sub
    ''' <summary>
    ''' The closing message is written before the handler is removed and the log is stopped, so it
    ''' still reaches the file.
    ''' </summary>
    Public Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Runs when the application ends

        WriteToLog("Application ending [C6RWS-0039]")

        ' Stop logging:
        RemoveHandler MessageRaising.LantarelMessage, AddressOf MessageHandler

        ' Stop logging:
        StopLog()

    End Sub
    Private Shared Sub MessageHandler(ByVal sender As Object, ByVal e As MessageEventArgs)
        ' Raised messages are flushed to disk at once instead of being left buffered.
        WriteToLog(e.TextAndSeverity, True)
    End Sub

#Region "Debug log"
    ''' <summary>
    ''' One lock serializes all access to mLogFile across request threads. SyncLock is re-entrant,
    ''' so StartLog can call WriteToLog and FlushLog while holding it.
    ''' </summary>
    Private Shared mLogFileLockObject As New Object()
    Private Shared mLogFile As ZZLogFile
    Private Shared Sub StartLog()
        ' Start application debug log file:
        If Not String.IsNullOrWhiteSpace(mLogsFolder) Then
            SyncLock mLogFileLockObject
                ' Start new log. This is because DAHS (up until 10.0beta35 calls the Information Layer Shutdown() twice, which crashes RWS instance. We want to remember which instance crashed, and that info is not available
                ' under old log. So we need to start new log whenever Shutdown gets called in this instance.
                ' Shutdown gets called twice each time DAHS ends, which is not a problem for DAHS, but is a problem here in RWS because this library does not get reloaded, we end up with:
                ' Shutdown -> Close() (which stops log) -> Shutdown() (which crashes with error 0037). The solution is to start new log in Shutdown, so the next crash gets recorded:
                Dim suffix As String = String.Empty
                ' Calling StartLog while a log is active closes that log and opens a new file
                ' ending in _r, reusing the same object.
                If Not (mLogFile Is Nothing) Then
                    If mLogFile.IsActive Then
                        mLogFile.StopLog()
                        suffix = "_r"
                    End If
                End If

                If mLogFile Is Nothing Then
                    mLogFile = New ZZLogFile
                End If
                ' At least the containing folder should exist:
                If Directory.Exists(mLogsFolder) Then
                    ' The name holds the local start time, the process ID padded to at least five
                    ' digits (ID 812 gives 00812) and the suffix, which keeps files from different
                    ' processes apart.
                    Dim logFileName As String = Path.Combine(mLogsFolder, String.Format("RWS {0:yyyy-MM-dd HH.mm.ss}.{1:00000}{2}.log", DateTime.Now, System.Diagnostics.Process.GetCurrentProcess.Id, suffix))
                    If mLogFile.StartLog(logFileName, My.Application.Info.Title, ZZLogFile.LogFileOptions.ShowTimestamp Or ZZLogFile.LogFileOptions.ShowThreadID Or ZZLogFile.LogFileOptions.ShowMilliseconds) Then
                        ' OK
                    Else
                        ' Cannot start log file
                        MessageRaising.RaiseMessage(SeverityLevel.Message, "C6RWS-0037", "Cannot create log file.")
                    End If
                Else
                    ' Not much we can do if that folder does not exist.
                End If
                ' Write the service startup info and dahs.ini info into log, for debugging.  
                ' Even if we cannot find the Cedar folder, 
                ' we still want to get the first chunk of log for this instance of the service.
                Try
                    ' Record info of all instances involved:
                    If Not (DahsIniInfo Is Nothing) Then
                        ' First list primary site ID:
                        For Each Entry As ZZDahsIniEntry In DahsIniInfo.DahsEntries
                            ' The match ignores letter case. Every entry is listed, including
                            ' duplicates and sites that failed setup.
                            If String.Compare(Entry.SiteID, mMainSiteID, True) = 0 Then
                                WriteToLog(Entry.SiteID & "   ** primary **")
                            Else
                                WriteToLog(Entry.SiteID)
                            End If
                        Next
                    End If
                Catch ex As Exception
                    Debug.Assert(False, "C6RWS-0038")
                End Try

                FlushLog()
            End SyncLock
        End If
    End Sub
    Private Shared Sub StopLog()
        SyncLock mLogFileLockObject
            If Not (mLogFile Is Nothing) Then
                mLogFile.StopLog()
            End If
        End SyncLock
    End Sub
    Private Shared Sub FlushLog()
        SyncLock mLogFileLockObject
            If Not (mLogFile Is Nothing) Then
                mLogFile.Flush()
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Does nothing until StartLog has created the log object, so callers need no check of their
    ''' own.
    ''' </summary>
    Friend Shared Sub WriteToLog(ByVal msg As String, Optional ByVal flushToDisk As Boolean = False)
        SyncLock mLogFileLockObject
            If Not (mLogFile Is Nothing) Then
                mLogFile.WriteToLog(msg, flushToDisk)
            End If
        End SyncLock
    End Sub
    Friend Shared Sub WriteToLog(ByVal msg() As String, Optional ByVal flushToDisk As Boolean = False)
        SyncLock mLogFileLockObject
            If Not (mLogFile Is Nothing) Then
                mLogFile.WriteToLog(msg, flushToDisk)
            End If
        End SyncLock
    End Sub

#End Region
End Class
