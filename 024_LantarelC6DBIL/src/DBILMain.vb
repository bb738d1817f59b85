Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports Lantarel.C6.Messages

Public Class DBILMain
    Implements IDisposable

#Region "Private Constants"

#Region "Constants relating to Registry"

    'Registry key to store user name and password
    '65BFC480-B0F2-4F44-8990-7A1ED53DF22E is a GUID generated on 9/8/2005

    Private Const cstrRegKeySiteIdPlaceholder As String = "$siteid$"
    Private Const cstrRegistryKey As String = _
          "HKCU\Software\Calranex\Cedar5 (temporary)\" & cstrRegKeySiteIdPlaceholder & "\{65BFC480-B0F2-4F44-8990-7A1ED53DF22E}"

#End Region

#Region "Constants for ConnectionString"

    Private Const cstrConnStrPlaceholder_Uid As String = "{UID}"
    Private Const cstrConnStrPlaceholder_Pwd As String = "{PWD}"

    Private Const cstrConnStrPlaceholder_BuiltinPwd_1 As String = "{PWD1}"
    Private Const cstrConnStrPlaceholder_BuiltinPwd_2 As String = "{PWD2}"
    Private Const cstrConnStrPlaceholder_BuiltinPwd_3 As String = "{PWD3}"
    Private Const cstrConnStrPlaceholder_BuiltinPwd_4 As String = "{PWD4}"
    Private Const cstrConnStrPlaceholder_BuiltinPwd_5 As String = "{PWD5}"
    Private Const cstrConnStrPlaceholder_BuiltinPwd_6 As String = "{PWD6}"

    Private Const cstrBuiltinPwd_1 As String = "<BUILTIN_PASSWORD_1>"
    Private Const cstrBuiltinPwd_2 As String = "<BUILTIN_PASSWORD_2>"
    Private Const cstrBuiltinPwd_3 As String = "<BUILTIN_PASSWORD_3>"
    Private Const cstrBuiltinPwd_4 As String = "<BUILTIN_PASSWORD_4>"
    Private Const cstrBuiltinPwd_5 As String = "<BUILTIN_PASSWORD_5>"
    Private Const cstrBuiltinPwd_6 As String = "<BUILTIN_PASSWORD_6>"

#End Region

    Private Const clngMaxMinutesBetweenLogons As Integer = 15
#End Region


    Private mstrApplicationName As String


#Region "Internal Objects"

    'objCedarDBConfig is the class for ConfigDB
    Private mobjCedarDBConfig As CedarDBConfig

    'objCedarDBAlarms is the class for AlarmsDB
    Private mobjCedarDBAlarms As CedarDBAlarms

    'objCedarDBData is the class for DataDB
    Private mobjCedarDBData As CedarDBData

    'objCedarDBDataShortTerm is the class for DataDBShortTerm
    Private mobjCedarDBDataShortTerm As CedarDBDataShortTerm

    'objCedarDBRealtime is the class for RealtimeDB
    Private mobjCedarDBRealtime As CedarDBRealtime

#End Region

#Region "Connection String Arrays"

    Private Const cstrOriginalSuffix As String = "#original#"

    ''' <summary>
    ''' Contains the connection strings for connecting to the ConfigDB databases for all Sites
    ''' </summary>
    ''' <remarks>The keys must be unique SiteIDs, not host names; each SiteID can has one
    ''' connection string for the corresponding ConfigDB.
    ''' The strings in this collection should have placeholders (i.e., {UID}, {PWD1}, etc) if the
    ''' <see cref="SetupSiteID"/> method has not yet been called for that Site.
    ''' Once SetupSiteID has been executed for that Site, the sensitive information will have been 
    ''' inserted into the connection strings.
    ''' </remarks>
    Protected mConnectionStrings_ConfigDB As ConnectionStringDictionary

    ''' <summary>
    ''' Contains the connection strings for connecting to the Alarms Results databases for all Sites
    ''' </summary>
    ''' <remarks>The keys must be unique SiteIDs, not host names; each SiteID can has one
    ''' connection string for the corresponding Alarms DB.
    ''' The strings in this collection should have placeholders (i.e., {UID}, {PWD1}, etc) if the
    ''' <see cref="SetupSiteID"/> method has not yet been called for that Site.
    ''' Once SetupSiteID has been executed for that Site, the sensitive information will have been 
    ''' inserted into the connection strings.
    ''' </remarks>
    Protected mConnectionStrings_AlarmsDB As ConnectionStringDictionary

    ''' <summary>
    ''' Contains the connection strings for connecting to the Results databases for all Sites
    ''' </summary>
    ''' <remarks>The keys must be unique SiteIDs, not host names; each SiteID can has one
    ''' connection string for the corresponding DataDB.
    ''' The strings in this collection should have placeholders (i.e., {UID}, {PWD1}, etc) if the
    ''' <see cref="SetupSiteID"/> method has not yet been called for that Site.
    ''' Once SetupSiteID has been executed for that Site, the sensitive information will have been 
    ''' inserted into the connection strings.
    ''' </remarks>
    Protected mConnectionStrings_DataDB As ConnectionStringDictionary

    ''' <summary>
    ''' Contains the connection strings for connecting to the Short Term Results databases for all Sites
    ''' </summary>
    ''' <remarks>The keys must be unique SiteIDs, not host names; each SiteID can has one
    ''' connection string for the corresponding DataDBShortTerm.
    ''' The strings in this collection should have placeholders (i.e., {UID}, {PWD1}, etc) if the
    ''' <see cref="SetupSiteID"/> method has not yet been called for that Site.
    ''' Once SetupSiteID has been executed for that Site, the sensitive information will have been 
    ''' inserted into the connection strings.
    ''' </remarks>
    Protected mConnectionStrings_DataShortTermDB As ConnectionStringDictionary

    ''' <summary>
    ''' Contains the connection strings for connecting to the Results databases for all Sites
    ''' </summary>
    ''' <remarks>The keys must be unique SiteIDs, not host names; each SiteID can has one
    ''' connection string for the corresponding RealtimeDB.
    ''' The strings in this collection should have placeholders (i.e., {UID}, {PWD1}, etc) if the
    ''' <see cref="SetupSiteID"/> method has not yet been called for that Site.
    ''' Once SetupSiteID has been executed for that Site, the sensitive information will have been 
    ''' inserted into the connection strings.
    ''' </remarks>
    Protected mConnectionStrings_RealtimeDB As ConnectionStringDictionary

#End Region

    Private mblnAreExtraTraceMessagesEnabled As Boolean

#Region "Public Properties and methods"

    Public Property AreExtraTraceMessagesEnabled() As Boolean
        <DebuggerStepThrough()> _
        Get
            Return mblnAreExtraTraceMessagesEnabled
        End Get
        <DebuggerStepThrough()> _
        Set(ByVal Value As Boolean)
            mblnAreExtraTraceMessagesEnabled = Value
        End Set
    End Property

    Public ReadOnly Property ApplicationName() As String
        <DebuggerStepThrough()> _
        Get
            Return mstrApplicationName
        End Get
    End Property

    Public ReadOnly Property CedarDBConfig() As CedarDBConfig
        <DebuggerStepThrough()> _
        Get
            Return mobjCedarDBConfig
        End Get
    End Property

    Public ReadOnly Property CedarDBAlarms() As CedarDBAlarms
        <DebuggerStepThrough()> _
        Get
            Return mobjCedarDBAlarms
        End Get
    End Property

    Public ReadOnly Property CedarDBData() As CedarDBData
        <DebuggerStepThrough()> _
        Get
            Return mobjCedarDBData
        End Get
    End Property

    Public ReadOnly Property CedarDBDataShortTerm() As CedarDBDataShortTerm
        <DebuggerStepThrough()> _
        Get
            Return mobjCedarDBDataShortTerm
        End Get
    End Property

    Public ReadOnly Property CedarDBRealtime() As CedarDBRealtime
        <DebuggerStepThrough()> _
        Get
            Return mobjCedarDBRealtime
        End Get
    End Property

    Public Sub New()
        Me.New(Nothing)
    End Sub

    Public Sub New(ByVal strApplicationName As String)
        If Not String.IsNullOrEmpty(strApplicationName) Then
            mstrApplicationName = strApplicationName.Trim()
            If Not String.IsNullOrEmpty(mstrApplicationName) Then
                mstrApplicationName = ZZConnectionStringMethods.CheckForInjection(mstrApplicationName, 0, False)
                If String.IsNullOrEmpty(mstrApplicationName) Then MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0012", "Invalid application name")
            End If
        End If

        mConnectionStrings_ConfigDB = New ConnectionStringDictionary() With {.DBDescription = "ConfigDB"}
        mConnectionStrings_AlarmsDB = New ConnectionStringDictionary() With {.DBDescription = "AlarmsDB"}
        mConnectionStrings_DataDB = New ConnectionStringDictionary() With {.DBDescription = "DataDB"}
        mConnectionStrings_DataShortTermDB = New ConnectionStringDictionary() With {.DBDescription = "DataShortTermDB"}
        mConnectionStrings_RealtimeDB = New ConnectionStringDictionary() With {.DBDescription = "RealtimeDB"}

        mobjCedarDBConfig = New CedarDBConfig(Me)
        mobjCedarDBAlarms = New CedarDBAlarms(Me)
        mobjCedarDBData = New CedarDBData(Me)
        mobjCedarDBDataShortTerm = New CedarDBDataShortTerm(Me)
        mobjCedarDBRealtime = New CedarDBRealtime(Me)
    End Sub

    Public Function SetupSiteID(ByVal siteID As String, ByVal strConfigConnectionString As String, _
          ByVal strAlarmsConnectionString As String, ByVal strDataConnectionString As String, _
          ByVal strDataShortTermConnectionString As String, ByVal strRealtimeConnectionString As String) As Boolean
        Return SetupSiteID(siteID, strConfigConnectionString, strAlarmsConnectionString, strDataConnectionString, _
          strDataShortTermConnectionString, strRealtimeConnectionString, False, False)
    End Function

    ''' <summary>
    ''' The connection strings by their newer names. A required realtime database must have a
    ''' connection string. This layer holds no AutoOutput database tables, so addTablesForAutoOutputDB
    ''' adds nothing.
    ''' </summary>
    Public Function SetupSiteID(ByVal siteID As String, ByVal connstrConfigDB As String, ByVal connstrAlarmsDB As String,
          ByVal connstrDataDB As String, ByVal connstrDataDB_ShortTerm As String, ByVal connstrRealtimeDB As String,
          ByVal realtimeDatabaseRequired As Boolean, ByVal addTablesForAutoOutputDB As Boolean,
          Optional ByVal blnIsNoninteractiveProcess As Boolean = False) As Boolean
        If realtimeDatabaseRequired AndAlso String.IsNullOrEmpty(connstrRealtimeDB) Then
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0018", "Cannot setup RealtimeDB connection string")
            Return False
        End If
        Return SetupSiteID(siteID, connstrConfigDB, connstrAlarmsDB, connstrDataDB, connstrDataDB_ShortTerm, connstrRealtimeDB,
          blnIsNoninteractiveProcess, False)
    End Function

    Public Function SetupSiteID(ByVal siteID As String, ByVal strConfigConnectionString As String, _
          ByVal strAlarmsConnectionString As String, ByVal strDataConnectionString As String, _
          ByVal strDataShortTermConnectionString As String, ByVal strRealtimeConnectionString As String, _
          ByVal blnIsNoninteractiveProcess As Boolean, ByVal blnForceWindowsAuthentication As Boolean) As Boolean
        ' Note to call this only if all of the values are previously known

        If blnForceWindowsAuthentication Then
            strConfigConnectionString = ZZConnectionStringMethods.ForceWindowsAuthenticationInConnStr(strConfigConnectionString)
            strAlarmsConnectionString = ZZConnectionStringMethods.ForceWindowsAuthenticationInConnStr(strAlarmsConnectionString)
            strDataConnectionString = ZZConnectionStringMethods.ForceWindowsAuthenticationInConnStr(strDataConnectionString)
            strDataShortTermConnectionString = ZZConnectionStringMethods.ForceWindowsAuthenticationInConnStr(strDataShortTermConnectionString)
            strRealtimeConnectionString = ZZConnectionStringMethods.ForceWindowsAuthenticationInConnStr(strRealtimeConnectionString)
        End If

        Dim strDBConnStr_UseForFailChecks As String = strConfigConnectionString
        Dim strALConnStr_UseForFailChecks As String = strAlarmsConnectionString
        Dim strDAConnStr_UseForFailChecks As String = strDataConnectionString
        Dim strSTDAConnStr_UseForFailChecks As String = strDataShortTermConnectionString
        Dim strRTDAConnStr_UseForFailChecks As String = strRealtimeConnectionString

        Dim blnSetupWasUnsuccessful As Boolean

        If Len(siteID) = 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0013", "Cannot setup blank SiteID")
            Exit Function
        End If

        'Send standard parameters including passwords.
        If Not CheckConnStringAndAskUserForUidPwd(siteID, "ConfigDB", strDBConnStr_UseForFailChecks, True, blnIsNoninteractiveProcess, strConfigConnectionString) Then
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0014", "Cannot setup ConfigDB connection string")
            blnSetupWasUnsuccessful = True
        End If

        If Not CheckConnStringAndAskUserForUidPwd(siteID, "AlarmsDB", strALConnStr_UseForFailChecks, False, blnIsNoninteractiveProcess, strAlarmsConnectionString) Then
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0015", "Cannot setup AlarmDB connection string")
            blnSetupWasUnsuccessful = True
        End If

        If Not CheckConnStringAndAskUserForUidPwd(siteID, "DataDB", strDAConnStr_UseForFailChecks, False, blnIsNoninteractiveProcess, strDataConnectionString) Then
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0016", "Cannot setup DataDB connection string")
            blnSetupWasUnsuccessful = True
        End If

        If Not CheckConnStringAndAskUserForUidPwd(siteID, "DataSTDB", strSTDAConnStr_UseForFailChecks, False, blnIsNoninteractiveProcess, strDataShortTermConnectionString) Then
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0017", "Cannot setup DataSTDB connection string")
            blnSetupWasUnsuccessful = True
        End If

        If Not CheckConnStringAndAskUserForUidPwd(siteID, "RealtimeDB", strRTDAConnStr_UseForFailChecks, False, blnIsNoninteractiveProcess, strRealtimeConnectionString) Then
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0018", "Cannot setup RealtimeDB connection string")
            blnSetupWasUnsuccessful = True
        End If

        If strConfigConnectionString <> "" Then
            strConfigConnectionString = ZZConnectionStringMethods.CheckForInjection(strConfigConnectionString, 0, True)
        End If
        If strAlarmsConnectionString <> "" Then
            strAlarmsConnectionString = ZZConnectionStringMethods.CheckForInjection(strAlarmsConnectionString, 0, True)
        End If
        If strDataConnectionString <> "" Then
            strDataConnectionString = ZZConnectionStringMethods.CheckForInjection(strDataConnectionString, 0, True)
        End If
        If strDataShortTermConnectionString <> "" Then
            strDataShortTermConnectionString = ZZConnectionStringMethods.CheckForInjection(strDataShortTermConnectionString, 0, True)
        End If
        If strRealtimeConnectionString <> "" Then
            strRealtimeConnectionString = ZZConnectionStringMethods.CheckForInjection(strRealtimeConnectionString, 0, True)
        End If

        MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6DBIL-0019", "ConfigDB connection string:   " + ZZConnectionStringMethods.GetSanitizedConnStr(strConfigConnectionString))
        MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6DBIL-0020", "Alarms connection string:     " + ZZConnectionStringMethods.GetSanitizedConnStr(strAlarmsConnectionString))
        MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6DBIL-0021", "DataDB connection string:     " + ZZConnectionStringMethods.GetSanitizedConnStr(strDataConnectionString))
        MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6DBIL-0022", "DataSTDB connection string:   " + ZZConnectionStringMethods.GetSanitizedConnStr(strDataShortTermConnectionString))
        MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6DBIL-0023", "RealtimeDB connection string: " + ZZConnectionStringMethods.GetSanitizedConnStr(strRealtimeConnectionString))

        If blnSetupWasUnsuccessful Then
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0024", "Found problem(s) with connection string(s)")
            Return False
        End If

        SetupSiteID2_AddConnStrToDict(mConnectionStrings_ConfigDB, "ConfigDB", siteID, strConfigConnectionString)
        SetupSiteID2_AddConnStrToDict(mConnectionStrings_ConfigDB, "ConfigDB", siteID & cstrOriginalSuffix, strDBConnStr_UseForFailChecks)

        SetupSiteID2_AddConnStrToDict(mConnectionStrings_AlarmsDB, "AlarmsDB", siteID, strAlarmsConnectionString)
        SetupSiteID2_AddConnStrToDict(mConnectionStrings_AlarmsDB, "AlarmsDB", siteID & cstrOriginalSuffix, strALConnStr_UseForFailChecks)

        SetupSiteID2_AddConnStrToDict(mConnectionStrings_DataDB, "DataDB", siteID, strDataConnectionString)
        SetupSiteID2_AddConnStrToDict(mConnectionStrings_DataDB, "DataDB", siteID & cstrOriginalSuffix, strDAConnStr_UseForFailChecks)

        SetupSiteID2_AddConnStrToDict(mConnectionStrings_DataShortTermDB, "DataSTDB", siteID, strDataShortTermConnectionString)
        SetupSiteID2_AddConnStrToDict(mConnectionStrings_DataShortTermDB, "DataSTDB", siteID & cstrOriginalSuffix, strSTDAConnStr_UseForFailChecks)

        SetupSiteID2_AddConnStrToDict(mConnectionStrings_RealtimeDB, "RealtimeDB", siteID, strRealtimeConnectionString)
        SetupSiteID2_AddConnStrToDict(mConnectionStrings_RealtimeDB, "RealtimeDB", siteID & cstrOriginalSuffix, strRTDAConnStr_UseForFailChecks)

        Return True

    End Function


    Private Sub SetupSiteID2_AddConnStrToDict(ByVal d As ConnectionStringDictionary, ByVal dbName As String, ByVal siteID As String, ByVal connStr As String)
        If d.ContainsKey(siteID) Then
            d.Remove(siteID)
            MessageRaising.RaiseMessage(SeverityLevel.Trace2, "C6DBIL-0025", String.Format("Replaced {0} connection string for '{1}'", dbName, siteID))
        End If
        d.Add(siteID, connStr)
    End Sub


    Private Function GetConnectionStringCore(ByVal d As ConnectionStringDictionary, ByVal dbName As String, ByVal siteID As String, Optional ByVal overrideConnectTimeout As Integer = 0) As String

        System.Diagnostics.Debug.Assert(d IsNot Nothing, "C6DBIL-0026")
        System.Diagnostics.Debug.Assert(Not String.IsNullOrEmpty(siteID), "C6DBIL-0027")

        Dim connStr As String = Nothing
        Try
            connStr = d(siteID)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0028", String.Format("No {0} connection string is defined for {1}", dbName, siteID), ex)
        End Try
        If String.IsNullOrEmpty(connStr) Then
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0029", String.Format("{0} connection string is blank for {1}", dbName, siteID))
        End If

        If overrideConnectTimeout > 0 Then
            connStr &= "; Connect Timeout=" & overrideConnectTimeout
        End If

        Return connStr

    End Function

    Public Function GetConnectionString_ConfigDB(ByVal siteID As String) As String
        ' Use this method to retrieve matching connection string(s) based on siteID.
        Return GetConnectionStringCore(mConnectionStrings_ConfigDB, "ConfigDB", siteID, 0)
    End Function

    Public Function GetConnectionString_ConfigDB(ByVal siteID As String, ByVal maxConnectTimeout As Integer) As String
        Return GetConnectionStringCore(mConnectionStrings_ConfigDB, "ConfigDB", siteID, maxConnectTimeout)
    End Function

    Public Function GetConnectionString_AlarmsDB(ByVal siteID As String) As String
        ' Use this method to retrieve matching connection string(s) based on siteID.
        Return GetConnectionStringCore(mConnectionStrings_AlarmsDB, "AlarmsDB", siteID, 0)
    End Function

    Public Function GetConnectionString_AlarmsDB(ByVal siteID As String, ByVal maxConnectTimeout As Integer) As String
        Return GetConnectionStringCore(mConnectionStrings_AlarmsDB, "AlarmsDB", siteID, maxConnectTimeout)
    End Function

    Public Function GetConnectionString_DataDB(ByVal siteID As String) As String
        ' Use this method to retrieve matching connection string(s) based on siteID.
        Return GetConnectionStringCore(mConnectionStrings_DataDB, "DataDB", siteID, 0)
    End Function

    Public Function GetConnectionString_DataDB(ByVal siteID As String, ByVal maxConnectTimeout As Integer) As String
        Return GetConnectionStringCore(mConnectionStrings_DataDB, "DataDB", siteID, maxConnectTimeout)
    End Function

    Public Function GetConnectionString_DataShortTermDB(ByVal siteID As String) As String
        ' Use this method to retrieve matching connection string(s) based on siteID.
        Return GetConnectionStringCore(mConnectionStrings_DataShortTermDB, "DataSTDB", siteID, 0)
    End Function

    Public Function GetConnectionString_DataShortTermDB(ByVal siteID As String, ByVal maxConnectTimeout As Integer) As String
        Return GetConnectionStringCore(mConnectionStrings_DataShortTermDB, "DataSTDB", siteID, maxConnectTimeout)
    End Function

    Public Function GetConnectionString_RealtimeDB(ByVal siteID As String) As String
        ' Use this method to retrieve matching connection string(s) based on siteID.
        Return GetConnectionStringCore(mConnectionStrings_RealtimeDB, "RealtimeDB", siteID, 0)
    End Function

    Public Function GetConnectionString_RealtimeDB(ByVal siteID As String, ByVal maxConnectTimeout As Integer) As String
        Return GetConnectionStringCore(mConnectionStrings_RealtimeDB, "RealtimeDB", siteID, maxConnectTimeout)
    End Function

    Public Function TestConnections2(Optional ByVal siteID As String = Nothing, Optional ByVal testReadWriteConnections As Boolean = True, Optional ByVal testConfigDBConnection As Boolean = True, Optional ByVal testAlarmDBConnection As Boolean = True, Optional ByVal testDataDBConnection As Boolean = True, Optional ByVal testDataSTDBConnection As Boolean = True, Optional ByVal testRealtimeDBConnection As Boolean = True, Optional ByVal attemptReconnection As Boolean = False) As Boolean
        Dim result As Boolean = True

        Try

            If Not String.IsNullOrEmpty(siteID) Then
                result = result And TestConnections_OneSiteID(siteID, testReadWriteConnections, testConfigDBConnection, testAlarmDBConnection, testDataDBConnection, testDataSTDBConnection, testRealtimeDBConnection)
            Else
                ' Test all connections for all Sites.
                For Each s As String In mConnectionStrings_ConfigDB.Keys
                    If s.EndsWith(cstrOriginalSuffix) Then Continue For
                    result = result And TestConnections_OneSiteID(s, testReadWriteConnections, testConfigDBConnection, testAlarmDBConnection, testDataDBConnection, testDataSTDBConnection, testRealtimeDBConnection)
                Next
            End If
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0030", "Error testing connection string(s)", ex)
        End Try

        ' A failed test is made once more when the caller asks for a reconnection attempt.
        If Not result AndAlso attemptReconnection Then Return TestConnections2(siteID, testReadWriteConnections, testConfigDBConnection, testAlarmDBConnection, testDataDBConnection, testDataSTDBConnection, testRealtimeDBConnection, False)
        Return result
    End Function

    Private Function TestConnections_OneSiteID(ByVal siteID As String, ByVal testReadWriteConnections As Boolean, _
          ByVal testConfigDBConnection As Boolean, ByVal testAlarmDBConnection As Boolean, _
          ByVal testDataDBConnection As Boolean, ByVal testDataSTDBConnection As Boolean, _
          ByVal testRealtimeDBConnection As Boolean) As Boolean

        Dim result As Boolean = True     ' Assume success.

        Try

            If result And testConfigDBConnection Then
                result = result = TestOneConnection(siteID, mobjCedarDBConfig, testReadWriteConnections)
            End If
            If result And testAlarmDBConnection Then
                result = result And TestOneConnection(siteID, mobjCedarDBAlarms, testReadWriteConnections)
            End If
            If result And testDataDBConnection Then
                result = result And TestOneConnection(siteID, mobjCedarDBData, testReadWriteConnections)
            End If
            If result And testDataSTDBConnection Then
                result = result And TestOneConnection(siteID, mobjCedarDBDataShortTerm, testReadWriteConnections)
            End If
            If result And testRealtimeDBConnection Then
                result = result And TestOneConnection(siteID, mobjCedarDBRealtime, testReadWriteConnections)
            End If

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0031", "Error testing connection string(s)", ex)
            result = False
        End Try

        Return result
    End Function

    Public Function TestConfigDBReadOnlyConnection(ByVal siteID As String) As Boolean
        Dim blnConfigDBIsAvailable As Boolean

        Try
            blnConfigDBIsAvailable = TestOneConnection(siteID, mobjCedarDBConfig, False)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0032", "ConfigDB read-only connection attempt failed", ex)
            Return False
        End Try

        ' If we can't connect, clear the logon memory (uid/pwd), so that alternate credentials can be tried.
        If Not blnConfigDBIsAvailable Then
            ' No live connections so clear cached creds so's we can try different ones.
            ClearLogonMemory(siteID)
        End If

        Return blnConfigDBIsAvailable
    End Function

    Private Function TestOneConnection(ByVal siteID As String, ByVal cedarDB As ICedarDB,
                                       ByVal testReadWriteConnections As Boolean) As Boolean
        Dim result As Boolean = True     ' Assume success.
        Dim conn As IDbConnection
        Dim result_workingConnFound As Boolean = True
        Dim connStr As String
        Dim strUserName As String

        strUserName = Nothing
        Try

            connStr = cedarDB.GetConnectionString(siteID)
            If String.IsNullOrEmpty(connStr) Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0033", String.Format("{0} connection string is empty", cedarDB.DBDescription))
                Return False
            End If

            If testReadWriteConnections Then
                MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6DBIL-0034", String.Format("Testing read-write connection to {0}...", cedarDB.DBDescription))
                ZZConnectionStringMethods.CheckConnStringForExpectedOptions(connStr)
                conn = cedarDB.GetNewReadWriteConnection(siteID)
                If conn Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0035", String.Format("Cannot establish read-write connection to {0}.", cedarDB.DBDescription))
                    result = False
                    result_workingConnFound = False
                Else
                    If conn.State = ConnectionState.Open Then
                        MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6DBIL-0036", String.Format("{0} read-write connection OK.", cedarDB.DBDescription))
                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0037", String.Format("{0} read-write connection not open.", cedarDB.DBDescription))
                        result = False
                        result_workingConnFound = False
                    End If
                    conn.Close()
                    conn = Nothing
                End If
            End If

            If (Not testReadWriteConnections) OrElse (Not result_workingConnFound) Then
                MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6DBIL-0038", String.Format("Testing read-only connection to {0}...", cedarDB.DBDescription))
                ZZConnectionStringMethods.CheckConnStringForExpectedOptions(connStr)
                conn = cedarDB.GetNewReadOnlyConnection(siteID)
                If conn Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0039", String.Format("Cannot establish read-only connection to {0}.", cedarDB.DBDescription))
                    result = False
                Else
                    If conn.State = ConnectionState.Open Then
                        MessageRaising.RaiseMessage(SeverityLevel.Trace, "C6DBIL-0040", String.Format("{0} read-only connection OK.", cedarDB.DBDescription))
                    Else
                        MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0041", String.Format("{0} read-only connection not open.", cedarDB.DBDescription))
                        result = False
                    End If
                    conn.Close()
                    conn = Nothing
                End If
            End If
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0042", "Error testing connection string(s)", ex)
            result = False
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Checks each connection string, asking the user for uid/pwd as reqd, and inserting
    ''' the uid/pwd into the conn string.
    ''' </summary>
    ''' <param name="siteID"></param>
    ''' <param name="dbName"></param>
    ''' <param name="connStr"></param>
    ''' <param name="allowedToAskUser"></param>
    ''' <param name="isNoninteractiveProcess"></param>
    ''' <param name="modifiedConnStr">The caller-provided string variable to be overwritten with the
    ''' modified connection string or with nothing if it can not be modified.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckConnStringAndAskUserForUidPwd(ByVal siteID As String, ByVal dbName As String, ByVal connStr As String, ByVal allowedToAskUser As Boolean, ByVal isNoninteractiveProcess As Boolean, ByRef modifiedConnStr As String) As Boolean

        Dim result As Boolean = True     ' Assume success.
        Dim strUid As String = Nothing, strPwd As String = Nothing, blnRequiresPwd As Boolean, blnRequiresUid As Boolean, blnUserWantsToUseWindowsLogon As Boolean

        Try
            modifiedConnStr = connStr   'modifiedConnStr will be changed if need be

            modifiedConnStr = Replace(modifiedConnStr, cstrConnStrPlaceholder_BuiltinPwd_1, cstrBuiltinPwd_1)
            modifiedConnStr = Replace(modifiedConnStr, cstrConnStrPlaceholder_BuiltinPwd_2, cstrBuiltinPwd_2)
            modifiedConnStr = Replace(modifiedConnStr, cstrConnStrPlaceholder_BuiltinPwd_3, cstrBuiltinPwd_3)
            modifiedConnStr = Replace(modifiedConnStr, cstrConnStrPlaceholder_BuiltinPwd_4, cstrBuiltinPwd_4)
            modifiedConnStr = Replace(modifiedConnStr, cstrConnStrPlaceholder_BuiltinPwd_5, cstrBuiltinPwd_5)
            modifiedConnStr = Replace(modifiedConnStr, cstrConnStrPlaceholder_BuiltinPwd_6, cstrBuiltinPwd_6)

            blnRequiresUid = (InStr(1, connStr, cstrConnStrPlaceholder_Uid, CompareMethod.Text) <> 0)
            blnRequiresPwd = (InStr(1, connStr, cstrConnStrPlaceholder_Pwd, CompareMethod.Text) <> 0)

            If blnRequiresUid = blnRequiresPwd Then
                ' Either they both need to be inserted or neither!
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0043", "Both placeholders ({UID} and {PWD}) are required in the connection string, or both must be omitted (" & dbName & ")")
                Return False
            End If

            If Not blnRequiresUid Then Return result

            GetUidPwdFromRegistry(siteID, strUid, strPwd, blnUserWantsToUseWindowsLogon)

            If blnUserWantsToUseWindowsLogon Then
                modifiedConnStr = ZZConnectionStringMethods.ForceWindowsAuthenticationInConnStr(modifiedConnStr)
                Return result
            End If

            If (Len(strUid) <> 0) And (Len(strPwd) <> 0) Then
                ' Got uid/pwd from registry
                modifiedConnStr = Replace(modifiedConnStr, cstrConnStrPlaceholder_Uid, strUid)
                modifiedConnStr = Replace(modifiedConnStr, cstrConnStrPlaceholder_Pwd, strPwd)
                Return result
            End If

            If Not allowedToAskUser Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0044", "Cannot get uid and pwd from user (" & dbName & ")")
                Return False
            End If

            If Not AskUserForUidPwd(siteID, strUid, strPwd, blnUserWantsToUseWindowsLogon) Then Return False
            If Not (blnUserWantsToUseWindowsLogon) And ((Len(strUid) = 0) Or (Len(strPwd) = 0)) Then Return False

            If blnUserWantsToUseWindowsLogon Then
                ' Remove uid/pwd from conn string.
                modifiedConnStr = ZZConnectionStringMethods.ForceWindowsAuthenticationInConnStr(modifiedConnStr)
            Else
                ' Insert uid/pwd into conn string.
                modifiedConnStr = Replace(modifiedConnStr, cstrConnStrPlaceholder_Uid, strUid)
                modifiedConnStr = Replace(modifiedConnStr, cstrConnStrPlaceholder_Pwd, strPwd)
            End If

            SaveUidPwdToRegistry(siteID, strUid, strPwd, blnUserWantsToUseWindowsLogon)

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0045", "Error while checking connection string", ex)
            result = False
        End Try

        Return result

    End Function

    Private Function AskUserForUidPwd(ByVal siteID As String, ByRef strUid As String, ByRef strPwd As String, ByRef blnUserWantsToUseWindowsLogon As Boolean) As Boolean

        MessageRaising.RaiseMessage(SeverityLevel.Warn, "C6DBIL-0046", "Cannot get uid and pwd from user; not implemented")
        Return False

    End Function

    Public Sub ClearLogonMemory(ByVal siteID As String)
        ' Note: this does not affect currently open connections in mobjCedarDBConfig etc.
        ClearUidPwdInRegistry(siteID)
    End Sub

    Private Function ClearUidPwdInRegistry(ByVal siteID As String) As Boolean
        ' Clear the userID and password from the registry
        MessageRaising.RaiseMessage(SeverityLevel.Warn, "C6DBIL-0047", "Cannot write to registry; not implemented")
        Return False
    End Function

    Private Function SaveUidPwdToRegistry(ByVal siteID As String, ByVal strUid As String, ByVal strPwd As String, ByVal blnUserWantsToUseWindowsLogon As Boolean) As Boolean
        MessageRaising.RaiseMessage(SeverityLevel.Warn, "C6DBIL-0048", "Cannot write to registry; not implemented")
        Return False
    End Function

    Private Sub GetUidPwdFromRegistry(ByVal siteID As String, ByRef strUid As String, ByRef strPwd As String, ByRef blnUserWantsToUseWindowsLogon As Boolean)
        strUid = Nothing
        strPwd = Nothing
        blnUserWantsToUseWindowsLogon = False
        MessageRaising.RaiseMessage(SeverityLevel.Warn, "C6DBIL-0049", "Cannot read from registry; not implemented")
    End Sub


#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    Protected Class ConnectionStringDictionary
        Inherits Dictionary(Of String, String)
        Public Property DBDescription As String
    End Class


    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Dispose of objects I created
                If Not (mobjCedarDBConfig Is Nothing) Then mobjCedarDBConfig.Dispose()
                If Not (mobjCedarDBAlarms Is Nothing) Then mobjCedarDBAlarms.Dispose()
                If Not (mobjCedarDBData Is Nothing) Then mobjCedarDBData.Dispose()
                If Not (mobjCedarDBDataShortTerm Is Nothing) Then mobjCedarDBDataShortTerm.Dispose()
                If Not (mobjCedarDBRealtime Is Nothing) Then mobjCedarDBRealtime.Dispose()


                mobjCedarDBConfig = Nothing
                mobjCedarDBAlarms = Nothing
                mobjCedarDBData = Nothing
                mobjCedarDBDataShortTerm = Nothing
                mobjCedarDBRealtime = Nothing

                mConnectionStrings_ConfigDB = Nothing
                mConnectionStrings_AlarmsDB = Nothing
                mConnectionStrings_DataDB = Nothing
                mConnectionStrings_DataShortTermDB = Nothing
                mConnectionStrings_RealtimeDB = Nothing

            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) Above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
