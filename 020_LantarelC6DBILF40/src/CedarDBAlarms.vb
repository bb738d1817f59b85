' Gives the rest of the program access to the alarms database. It builds connection strings and
' connections through the parent, inserts alarm rows with csp_InsertAlarm, marks them inactive
' with csp_InactivateAlarm, and reads backup status with csp_GetDBBackupStatus.
' CreateNewAlarmRecord and WriteStrToAlarmLog both build an Alarm stamped with
' DefaultAckHandlingMethod and hand it to InsertAlarm, which can also read back the new record's
' GUID. Each database method opens its own connection and closes it in a Finally block, so no
' connection outlives a call. Exceptions never reach callers: they are reported through
' RaiseMessage and turned into Nothing, False or an error state.
Option Strict On
Option Explicit On
Option Infer Off


Imports System.Data
Imports Lantarel.C6.Messages


Public Class CedarDBAlarms
    Implements ICedarDB
    Implements IDisposable


    ''' <summary>
    ''' Source of every connection string used here; set once by the constructor and only read
    ''' afterwards.
    ''' </summary>
    Protected mParent As DBILMain
    Protected mUsernameCached As String

    ''' <summary>
    ''' Copied into each Alarm that CreateNewAlarmRecord and WriteStrToAlarmLog build, so changing
    ''' it affects only alarms created after the change; until set it holds the enum's zero value.
    ''' </summary>
    Protected mDefaultAckHandlingMethod As AlarmAckHandlingMethodEnum



    ''' <summary>
    ''' Friend, so only code in the same assembly can create an instance, always tied to one parent.
    ''' </summary>
    Friend Sub New(parent As DBILMain)
        Me.mParent = parent
    End Sub


    Public ReadOnly Property DBDescription() As String Implements ICedarDB.DBDescription
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return "AlarmsDB"
        End Get
    End Property

    ''' <summary>
    ''' Passes straight through to the parent, which decides the server and database for the given
    ''' site.
    ''' </summary>
    Public Function GetConnectionString(siteID As String) As String Implements ICedarDB.GetConnectionString
        Return mParent.GetConnectionString_AlarmsDB(siteID)
    End Function



    ''' <summary>
    ''' Same as the one-argument overload but with a connect timeout that replaces the default in
    ''' the built string.
    ''' </summary>
    Public Function GetConnectionString(ByVal siteID As String, overrideConnectTimeout As Integer) As String Implements ICedarDB.GetConnectionString
        Return mParent.GetConnectionString_AlarmsDB(siteID, overrideConnectTimeout)
    End Function


    Public Function GetNewReadOnlyConnection(siteID As String) As IDbConnection Implements ICedarDB.GetNewReadOnlyConnection
        ' The Boolean passed to GetNewConnection is the only difference from
        ' GetNewReadWriteConnection; both use the same site connection string.
        Return ZZDatabaseMethods.GetNewConnection(Me.GetConnectionString(siteID), False)
    End Function


    Public Function GetNewReadWriteConnection(siteID As String) As IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        Return ZZDatabaseMethods.GetNewConnection(Me.GetConnectionString(siteID), True)
    End Function

    Public Function GetNewReadWriteConnection(ByVal siteID As String, overrideConnectTimeout As Integer) As IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        ' Used by GetDBBackupStatus so a caller can allow a longer or shorter connect timeout for
        ' that check.
        Return ZZDatabaseMethods.GetNewConnection(Me.GetConnectionString(siteID, overrideConnectTimeout), True)
    End Function



    Public ReadOnly Property Parent() As DBILMain
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return Me.mParent
        End Get
    End Property

    Public Property DefaultAckHandlingMethod() As AlarmAckHandlingMethodEnum
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return Me.mDefaultAckHandlingMethod
        End Get
        <System.Diagnostics.DebuggerStepThrough()>
        Set(value As AlarmAckHandlingMethodEnum)
            Me.mDefaultAckHandlingMethod = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the saved Alarm with RecordGUID filled from the insert, or Nothing if the insert or
    ''' anything before it fails; failures are reported through RaiseMessage, not thrown.
    ''' </summary>
    Public Function CreateNewAlarmRecord(siteID As String, category As String, severity As AlarmSeverityEnum, alarmMsg As String, activeDate As DateTime, inactiveDate As DateTime?, xvalue As String _
                                         , alarmGroup As String, alarmSource As String) _
                                   As Alarm
        Try

            Dim alarm As New Alarm(siteID)
            With alarm
                .AckHandlingMethod = Me.DefaultAckHandlingMethod
                .Category = category
                .Severity = severity
                .AlarmMsg = alarmMsg
                .ActiveDate = activeDate
                .InactiveDate = inactiveDate
                .XValue = xvalue
                .AlarmGroup = alarmGroup
                .AlarmSource = alarmSource
            End With

            ' True asks InsertAlarm to read back the new GUID; on failure the half-built object is
            ' dropped so callers never hold an alarm that is not in the database.
            If Not Me.InsertAlarm(alarm, True) Then
                alarm = Nothing
                Return Nothing
            End If

            Return alarm

        Catch ex As Exception
            ' Any exception, including one from setting Alarm properties, becomes an error message
            ' and a Nothing result.
            RaiseMessage(SeverityLevel.Error0040_UnrecoverableException _
                         , "C6DBIL-0099" _
                         , "Cannot create alarm record." _
                         , ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes a log-style entry in a single call, with category defaulting to STATUS and severity
    ''' to LogOnly; nothing is returned, so callers cannot tell whether the write succeeded.
    ''' </summary>
    Public Sub WriteStrToAlarmLog(ByVal siteID As String _
                                 , activeDate As DateTime _
                                 , ByVal alarmMsg As String _
                                 , Optional ByVal category As String = "STATUS" _
                                 , Optional ByVal severity As AlarmSeverityEnum = AlarmSeverityEnum.LogOnly _
                                 , Optional ByVal alarmGroup As String = Nothing _
                                 , Optional ByVal alarmSource As String = Nothing _
                                 )
        Try
            ' A blank source only raises an informational message and does not stop the write; the
            ' message text is cut to 60 characters with an ellipsis to keep the notice short.
            If String.IsNullOrEmpty(alarmSource) Then
                RaiseMessage(SeverityLevel.Info0100_Informational _
                             , "C6DBIL-0100" _
                             , "AlarmSource is blank." _
                             , "Msg=" & ZZStringMethods.ExtractFirstFewCharsFromStringAndAddEllipsis(alarmMsg, 60))
            End If

            Dim alarm As New Alarm(siteID)
            With alarm
                .AckHandlingMethod = Me.DefaultAckHandlingMethod
                .Category = category
                .Severity = severity
                .AlarmMsg = alarmMsg
                .ActiveDate = activeDate
                ' Inactive date equals active date, so the entry is stored as starting and ending
                ' at the same moment rather than as an open alarm.
                .InactiveDate = activeDate
                .XValue = Nothing
                .AlarmGroup = alarmGroup
                .AlarmSource = alarmSource
            End With

            ' No GUID is requested and the Boolean result is ignored; InsertAlarm reports its own
            ' failures.
            Me.InsertAlarm(alarm, False)

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error0040_UnrecoverableException _
                         , "C6DBIL-0101" _
                         , "Cannot create alarm record." _
                         , ex)
        End Try

    End Sub


    ''' <summary>
    ''' Precondition: the record has no GUID yet, which is checked only by Debug.Assert in debug
    ''' builds. Returns False when the connection cannot be opened or an exception occurs, otherwise
    ''' the result of the reader call, or True for the non-query path.
    ''' </summary>
    Friend Function InsertAlarm(ByVal alarmRecord As Alarm _
                                , ByVal blnReturnNewGuid As Boolean) _
                          As Boolean

        Dim blnSuccess As Boolean = True
        Dim cn As IDbConnection = Nothing
        Dim dr As IDataReader = Nothing

        Try
            Debug.Assert(Not alarmRecord.RecordGUID.HasValue, "C6DBIL-0102")

            cn = Me.GetNewReadWriteConnection(alarmRecord.SiteID)
            If cn Is Nothing Then
                RaiseMessage(SeverityLevel.Error0040_UnrecoverableException _
                             , "C6DBIL-0103" _
                             , "Cannot insert Alarm record; Cannot open connection")

                Return False
            End If

            ' String parameters use ReplaceEmptyStringWithNull, so an empty category, site, group
            ' or source reaches the procedure as NULL; sizes 10, 20, 255 and 128 bound those
            ' columns.
            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_InsertAlarm")
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, alarmRecord.SiteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@category", DbType.AnsiString, 20, alarmRecord.Category, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@severity", DbType.Int32, alarmRecord.Severity, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@alarmMsg", DbType.AnsiString, alarmRecord.AlarmMsg, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@activeDate", DbType.DateTime, alarmRecord.ActiveDate, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@inactiveDate", DbType.DateTime, alarmRecord.InactiveDate, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@xValue", DbType.Xml, alarmRecord.XValue, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@alarmGroup", DbType.AnsiString, 20, alarmRecord.AlarmGroup, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@alarmSource", DbType.AnsiString, 255, alarmRecord.AlarmSource, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)

                ' Not sure what this field is about but we never use it. 
                .AddNewParameter("@createdBy", DbType.AnsiString, 128, Nothing, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)


            End With

            If blnReturnNewGuid Then
                ' The reader is needed only to fetch the GUID that the procedure returns in the
                ' first column of its first row.
                blnSuccess = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, cn, dr, CommandBehavior.Default)
                If blnSuccess Then
                    ' If the procedure returns no row, RecordGUID stays empty while the method
                    ' still reports success.
                    If dr.Read Then
                        alarmRecord.RecordGUID = dr.GetGuidSafe(0)
                    End If
                End If
            Else
                ' Without a GUID request the procedure runs with no reader, and its row count is
                ' not examined.
                cmd.ExecuteNonQuery()
            End If

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error0040_UnrecoverableException _
                         , "C6DBIL-0104" _
                         , "Cannot insert Alarm record." _
                         , ex)
            Return False
        Finally
            ' Runs on every exit, including the early Return False and the catch path; the reader
            ' is closed before the connection it depends on.
            If dr IsNot Nothing Then
                dr.Close()
            End If
            If cn IsNot Nothing Then
                cn.Close()
            End If

        End Try

        Return blnSuccess
    End Function



    ''' <summary> Inactivate an existing alarm record. </summary>
    Public Function InactivateAlarm(ByVal alarmRecord As Alarm _
                                    , Optional ByVal dasMsg As String = Nothing) _
                              As Boolean


        ' Starts True, so success means only that no connection failure or exception happened, not
        ' that a row was found.
        Dim blnSuccess As Boolean = True
        Dim cn As IDbConnection = Nothing

        Try
            ' Precondition: the alarm must already have a GUID, normally one set by InsertAlarm
            ' with blnReturnNewGuid True; this is checked only in debug builds.
            Debug.Assert(alarmRecord.RecordGUID.HasValue, "C6DBIL-0105")

            cn = Me.GetNewReadWriteConnection(alarmRecord.SiteID)
            If cn Is Nothing Then
                RaiseMessage(SeverityLevel.Error0040_UnrecoverableException _
                             , "C6DBIL-0106" _
                             , "Cannot inactivate Alarm record; Cannot open connection.")

                Return False
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_InactivateAlarm")
            With cmd
                .AddNewParameter("@recordID", DbType.Guid, alarmRecord.RecordGUID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                ' No inactive time is supplied from here, so a caller cannot choose the time
                ' through this method.
                .AddNewParameter("@inactiveDate", DbType.DateTime, Nothing, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@dasMsg", DbType.AnsiString, 255, dasMsg, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)

            End With

            ' The affected-row count is discarded; an unknown GUID still yields True.
            cmd.ExecuteNonQuery()


        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error0040_UnrecoverableException _
                         , "C6DBIL-0107" _
                         , "Cannot inactivate Alarm record." _
                         , ex)
            Return False
        Finally
            If cn IsNot Nothing Then
                cn.Close()
            End If

        End Try

        Return blnSuccess

    End Function


    ''' <summary>
    ''' Never returns Nothing: the returned object carries ErrorConnectingToDB,
    ''' ErrorCallingStoredProc or ErrorOther, or is loaded from the procedure's result, so callers
    ''' check its state instead of a Boolean.
    ''' </summary>
    Public Function GetDBBackupStatus(ByVal siteID As String, overrideConnectTimeout As Integer) As DbBackupStatusSingle
        Dim blnSuccess As Boolean = True
        Dim cn As IDbConnection = Nothing
        Dim dr As IDataReader = Nothing
        Dim objOutput As New DbBackupStatusSingle

        Try

            cn = Me.GetNewReadWriteConnection(siteID, overrideConnectTimeout)
            If cn Is Nothing Then
                RaiseMessage(SeverityLevel.Error0040_UnrecoverableException _
                             , "C6DBIL-0000" _
                             , "Cannot get database backup status; Cannot open connection")

                ' Nothing is passed as the second argument of SetBackupState on each error path.
                objOutput.SetBackupState(DbBackupStateEnum.ErrorConnectingToDB, Nothing)
                Return objOutput
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_GetDBBackupStatus")

            ' Success here means only that the command ran and produced a reader; reading the row
            ' is left to LoadObjectFromCurrentRecord.
            blnSuccess = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, cn, dr, CommandBehavior.Default)

            If Not blnSuccess Then
                objOutput.SetBackupState(DbBackupStateEnum.ErrorCallingStoredProc, Nothing)
            Else
                objOutput.LoadObjectFromCurrentRecord(dr)
            End If

            Return objOutput

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error0040_UnrecoverableException _
                         , "C6DBIL-0000" _
                         , "Cannot get database backup status" _
                         , ex)

            objOutput.SetBackupState(DbBackupStateEnum.ErrorOther, Nothing)
            Return objOutput

        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
            If cn IsNot Nothing Then
                cn.Close()
            End If

        End Try

    End Function


#Region " IDisposable Support "

    ' To detect redundant calls
    Private disposedValue As Boolean

    ''' <summary> IDisposable </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' Connections are always locals in the methods above, so there is nothing to release here;
        ' the flag only records that Dispose has run.
        If Not Me.disposedValue Then

            If disposing Then
            End If

        End If
        Me.disposedValue = True
    End Sub

    ''' <summary> IDisposable </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Stops a finalizer from running for this object once Dispose has been called.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
