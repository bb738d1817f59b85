Imports Lantarel.C6.Messages
Imports Lantarel.C6.DBIL.ZZIDbCommandExtensions.ZeroValueReplacementOption

''' <summary>This holds a class containing the database access methods for the shortTermDB database.</summary>
''' <remarks></remarks>
Public Class CedarDBDataShortTerm
    Implements ICedarDB
    Implements IDisposable

    ''' <summary>This holds the DBILMain instance that 'owns' this instance; the clss instance that referenced us to give us our connection strings etc.</summary>
    Protected mParent As DBILMain

#Region " Auditing/Tracking Usernames"  'Note that only non-null values are used

    ''' <summary> This contains username that is read when the DBIL.CacheUsernames method is called by the UI (ie C6). </summary>
    ''' <remarks></remarks>
    Protected mUsernameCached As String

#End Region

    ''' <summary> This initialises a new instance of the CedarDBDataShortTerm class. </summary>
    Friend Sub New(ByVal parent As DBILMain)
        ' The parent is the only source of connection strings. This class holds no connection
        ' between calls, so every method opens and closes its own.
        mParent = parent
    End Sub

    ''' <summary>CedarDBData(Short Term) Database Description </summary>
    ''' <value>A string containing the database description that is used in celltype connections</value>
    ''' <remarks>This is required to be used by celltype connections e.g. the DBILConnection. 
    ''' It is of the form "DataDBShortTerm" and must not be changed for backwards compatibility. Especially as we want to maintain the same database name.
    ''' </remarks>
    Public ReadOnly Property DBDescription() As String Implements ICedarDB.DBDescription
        <DebuggerStepThrough()> Get
            Return "DataDBShortTerm"
        End Get
    End Property

    ''' <summary>
    ''' Gets a connection string to this database and/or for the supplied siteID using the value from the tracker
    ''' </summary>
    ''' <param name="siteID">The siteID to set the connection for</param>
    ''' <returns>A connection string to the ShortTerm database for the selected site</returns>
    ''' <remarks> This checks the session for a DB connection, if it can't find one for this database
    ''' then it gets a new one from the DBConnectionsTracker in the Engine</remarks>
    Public Function GetConnectionString(ByVal siteID As String) As String Implements ICedarDB.GetConnectionString

        ' Resolution is delegated to the parent for each site. Nothing is cached here, so each
        ' call gets the parent's current value.
        Return mParent.GetConnectionString_DataShortTermDB(siteID)
    End Function

    ''' <summary>
    ''' This overload allows a user-defined connect timeout to be specified, instead of using the default from configuration.
    ''' </summary>
    ''' <param name="siteID">The siteID to set the connection for</param>
    ''' <param name="overrideConnectTimeout">The time (in seconds) to wait for a connection to the DB to open.
    '''         Can be set to zero to specify infinity.</param>
    ''' <returns>A connection string to the ShortTerm database for the selected site</returns>
    ''' <remarks></remarks>
    Public Function GetConnectionString(ByVal siteID As String, _
                                    ByVal overrideConnectTimeout As Integer) As String Implements ICedarDB.GetConnectionString

        Return mParent.GetConnectionString_DataShortTermDB(siteID, overrideConnectTimeout)
    End Function

    ''' <summary>
    ''' Gets a new read only connection to this database (opened)
    ''' </summary>
    ''' <param name="siteID">The siteID to set the connection for</param>
    ''' <returns>A new IDBConnection set to the current ShortTerm database for the selected site </returns>
    ''' <remarks> This checks the session for a DB connection, if it can't find one for this database
    ''' then it gets a new one from the DBConnectionsTracker and stores that for later.</remarks>
    Public Function GetNewReadOnlyConnection(ByVal siteID As String) As System.Data.IDbConnection Implements ICedarDB.GetNewReadOnlyConnection

        ' The read-only and read/write connections use the same connection string. Only the
        ' boolean flag passed to GetNewConnection differs.
        Return ZZDatabaseMethods.GetNewConnection(GetConnectionString(siteID), False)
    End Function

    ''' <summary>
    ''' Gets a connection to this database for the updating site(s) - separate as for backwards compatibility.
    ''' This uses the "updating" username for this site
    ''' </summary>
    ''' <param name="siteID"></param>
    ''' <returns>A new IDBConnection set to the current ShortTerm database where data can be updated or inserted - for this site only.</returns>
    ''' <remarks></remarks>
    Public Function GetNewReadWriteConnection(ByVal siteID As String) As System.Data.IDbConnection Implements ICedarDB.GetNewReadWriteConnection

        ' True marks the connection as writable. The string comes from the same
        ' GetConnectionString(siteID) as the read-only overload.
        Return ZZDatabaseMethods.GetNewConnection(GetConnectionString(siteID), True)
    End Function

    ''' <summary>
    ''' This overload allows a user-specified connect timeout to be specified, instead of using the default from configuration.
    ''' </summary>
    ''' <param name="siteID">The siteID to set the connection for</param>
    ''' <param name="overrideConnectTimeout">The time (in seconds) to wait for a connection to the DB to open.
    '''         Can be set to zero to specify infinity.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewReadWriteConnection(ByVal siteID As String, _
                                    ByVal overrideConnectTimeout As Integer) As System.Data.IDbConnection Implements ICedarDB.GetNewReadWriteConnection

        ' The timeout override goes into the connection string itself rather than onto the
        ' opened connection, so it affects only this connection.
        Return ZZDatabaseMethods.GetNewConnection(GetConnectionString(siteID, overrideConnectTimeout), True)
    End Function


    ''' <summary>Returns the instance that created this instance - typically the one instance across the entie application.  </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Parent() As DBILMain Implements ICedarDB.Parent
        <DebuggerStepThrough()> Get
            Return mParent
        End Get
    End Property

#Region " GetDBBackupStatus "
    ''' <summary>
    ''' Gets current database Backup status.
    ''' </summary>
    ''' <param name="siteID">identify database</param>
    ''' <returns>status record, will have a non-OK state on any error</returns>
    ''' <remarks></remarks>
    Public Function GetDBBackupStatus(ByVal siteID As String, _
                                    ByVal overrideConnectTimeout As Integer) _
                                    As DbBackupStatusSingle Implements ICedarDB.GetDBBackupStatus

        'This code plagerised from the BinLIB SoftwareOptionDB.vb
        Dim blnSuccess As Boolean = True

        ' All three are declared before the Try so the Finally block can close whatever was
        ' opened, even when an early Return or an exception occurs.
        Dim cnNew As System.Data.IDbConnection = Nothing
        Dim rd As System.Data.IDataReader = Nothing
        ' The status object is created first so every exit path, including the Catch, can
        ' return it with an error state instead of Nothing.
        Dim objNewBackupStatus = New DbBackupStatusSingle

        Try
            'get connection
            cnNew = GetNewReadWriteConnection(siteID, overrideConnectTimeout)
            ' A missing connection is reported as ErrorConnectingToDB, separately from a
            ' failed sproc call, so callers can tell the two causes apart.
            If cnNew Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", "Cannot get database backup status; Cannot open connection")
                objNewBackupStatus.SetBackupState(DbBackupStateEnum.ErrorConnectingToDB, Nothing)
                Return objNewBackupStatus
            End If

            'call sproc
            Dim cmd As System.Data.IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cnNew, "csp_GetDBBackupStatus")
            ' Unlike the insert methods, this overload of the execute helper is given the
            ' already opened connection and no connection string.
            blnSuccess = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, cnNew, rd, System.Data.CommandBehavior.Default)
            ' When the execute helper fails, the state is set directly and no record is loaded
            ' from the reader.
            If Not blnSuccess Then
                objNewBackupStatus.SetBackupState(DbBackupStateEnum.ErrorCallingStoredProc, Nothing)
            Else
                ' On success, every status field comes from the reader's current record.
                objNewBackupStatus.LoadObjectFromCurrentRecord(rd)
            End If

            Return objNewBackupStatus

        Catch ex As Exception
            ' Exceptions raised inside the Try are logged and mapped to ErrorOther rather than
            ' rethrown. Callers therefore inspect the returned state, not catch exceptions.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", "Cannot get database backup status", ex)
            objNewBackupStatus.SetBackupState(DbBackupStateEnum.ErrorOther, Nothing)
            Return objNewBackupStatus

        Finally
            ' The reader is closed before the connection it reads from.
            If rd IsNot Nothing Then rd.Close()
            If cnNew IsNot Nothing Then cnNew.Close()
        End Try

    End Function
#End Region


#Region "Internal Server Monitoring"

#Region " InsertNewIOAuditGroup, intended for Internal Server Monitoring "
    ''' <summary>
    ''' Inserts a new IOAuditGroup record, used to group of IOAuditData objects.
    ''' </summary>
    ''' <param name="siteID">database to add record to.</param>
    ''' <param name="dtmTStamp">xxx</param>
    ''' <param name="xValue">xxx</param>
    ''' <returns>guid for new record, null on any error</returns>
    ''' <remarks></remarks>
    Public Function InsertNewIOAuditGroup(ByVal siteID As String, _
                                        ByVal dtmTStamp As Date, _
                                        ByVal xValue As String) _
                                        As System.Nullable(Of System.Guid)

        'This code plagerised from the CroloDBData.vb
        Dim guidGuid As System.Nullable(Of System.Guid) = Nothing

        Dim cn As System.Data.IDbConnection = Nothing
        Dim rd As System.Data.IDataReader = Nothing

        Try
            ' Each insert opens its own read/write connection with the configured default
            ' timeout.
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0131", "Cannot InsertNewIOAuditGroup; Cannot open connection")
                ' Callers get a null Guid for both connection failure and sproc failure. The
                ' cause is only visible in the logged message codes.
                Return Nothing
            End If
            Dim cmd As System.Data.IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_InsertNewIOAuditGroupST")

            With cmd
                ' An empty site ID is sent as NULL, and the parameter is limited to 10
                ' characters.
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ReplaceEmptyStringWithNull)
                .AddNewParameter("@tstamp", DbType.DateTime, dtmTStamp, ParameterDirection.Input, ReplaceMinDateWithNull)
                ' A size of -1 sends the string with unbounded length, so a long xValue is not
                ' cut to a fixed size.
                .AddNewParameter("@xValue", DbType.AnsiString, -1, xValue, ParameterDirection.Input, ReplaceEmptyStringWithNull)
            End With

            'run sproc
            If ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, rd, System.Data.CommandBehavior.Default) = False Then Return Nothing

            ' Only the first row is used: column 0 holds the new group Guid returned by the
            ' sproc. The loop exits after one pass. If no row comes back, guidGuid stays
            ' Nothing.
            While rd.Read()
                'read the new guid that sproc returns
                guidGuid = rd.GetGuidSafe(0)
                rd.Close()
                Exit While
            End While

            ' Nothing here means the sproc returned no row, not that an exception occurred.
            Return guidGuid

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0132", "Cannot InsertNewIOAuditGroup.", ex)
            Return Nothing

        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function
#End Region

#Region " InsertIOAuditDataPoint, intended for Internal Server Monitoring "
    ''' <summary>
    ''' Inserts a new record into IOAuditData.
    ''' May error on attempt to insert duplicate record.
    ''' Occasional duplicates may be due to loss of pcware access to data, if so just discard data causing error and continue.
    ''' </summary>
    ''' <param name="auditGroupGuid">IOAuditGroup guid</param>
    ''' <param name="siteID">IOAuditData.siteID</param>
    ''' <param name="strIOID">IOAuditData.ioID</param>
    ''' <param name="dtmTStamp">IOAuditData.tstamp</param>
    ''' <param name="nValue">IOAuditData.nValue</param>
    ''' <param name="xValue">IOAuditData.xValue</param>
    ''' <returns>True on success, false on any error</returns>
    ''' <remarks></remarks>
    Public Function InsertIOAuditDataPoint(ByVal auditGroupGuid As System.Nullable(Of System.Guid), _
                                        ByVal siteID As String, _
                                        ByVal strIOID As String, _
                                        ByVal dtmTStamp As Date, _
                                        ByVal nValue As System.Nullable(Of Decimal), _
                                        ByVal xValue As String) _
                                        As Boolean

        'This code plagerised from the CroloDBData.vb
        Dim cn As System.Data.IDbConnection = Nothing
        Dim rd As System.Data.IDataReader = Nothing

        Try
            ' Each data point opens and closes its own connection, so inserting many points
            ' one by one costs one connection per point.
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0133", "Cannot InsertIOAuditDataPoint; Cannot open connection")
                Return False
            End If
            Dim cmd As System.Data.IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_InsertIOAuditDataST")

            With cmd
                .AddNewParameter("@auditGroupID", DbType.Guid, auditGroupGuid, ParameterDirection.Input, ReplaceMinDateWithNull)
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ReplaceEmptyStringWithNull)
                ' The IO identifier is limited to 50 characters, and an empty one is sent as
                ' NULL.
                .AddNewParameter("@ioID", DbType.AnsiString, 50, strIOID, ParameterDirection.Input, ReplaceEmptyStringWithNull)
                .AddNewParameter("@tstamp", DbType.DateTime, dtmTStamp, ParameterDirection.Input, ReplaceMinDateWithNull)
                ' Precision 19 and scale 7 allow 12 digits before the point and 7 after. For
                ' example, 123456789012.1234567 fits, and more decimal places do not.
                .AddNewParameter("@nValue", DbType.Decimal, nValue, 19, 7, ParameterDirection.Input)
                .AddNewParameter("@xValue", DbType.AnsiString, -1, xValue, ParameterDirection.Input, ReplaceEmptyStringWithNull)
            End With

            'run sproc
            cmd.ExecuteNonQuery()

            ' True is returned only after ExecuteNonQuery completes without an exception. A
            ' duplicate key rejected by the database surfaces as an exception and becomes
            ' False, so the caller can discard that point and continue.
            Return True

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0134", "Cannot InsertIOAuditDataPoint", ex)
            Return False

        Finally
            If rd IsNot Nothing Then rd.Close()
            If cn IsNot Nothing Then cn.Close()
        End Try

    End Function
#End Region

#Region " InsertIOAuditDataPoint2, intended for Internal Server Monitoring "
    ''' <summary>
    ''' Inserts a new record into IOAuditData.
    ''' May error on attempt to insert duplicate record.
    ''' Occasional duplicates may be due to loss of pcware access to data, if so just discard data causing error and continue.
    ''' </summary>
    ''' <param name="objIOAuditDataPoint">object containing IOAuditData record to insert.</param>
    ''' <returns>True on success, false on any error</returns>
    ''' <remarks></remarks>
    Public Function InsertIOAuditDataPoint2(ByVal objIOAuditDataPoint As IOAuditDataPoint) _
                                                                As Boolean
        ' A null point counts as a failed insert. It returns without opening a connection or
        ' logging a message.
        If objIOAuditDataPoint Is Nothing Then Return False
        With objIOAuditDataPoint
            ' Every field is forwarded unchanged, so the same NULL substitutions and size
            ' limits as the single-point insert apply.
            Return InsertIOAuditDataPoint(.AuditGroupGUID, .SiteID, .IOID, .TStamp, .NValue, .XValue)
        End With
    End Function
#End Region

#Region " InsertIOAuditDataPointMultiple2, intended for Internal Server Monitoring "
    ''' <summary>
    ''' Inserts multiple records into the IOAuditData table.
    ''' Any records already with same key will not be overwritten.
    ''' </summary>
    ''' <param name="auditGroupGuid">IOAuditGroup guid</param>
    ''' <param name="siteID">Cedar site to query</param>
    ''' <param name="strNewIOXml">an XML block containing the IOData to be written into IO. See IOAuditData.xml for format details. elements siteID,ioID,tstamp are REQUIRED, others are optional.</param>
    ''' <param name="dtmTStamp">IOAuditData.tstamp, same for all records</param>
    ''' <returns>True on success, false on any error. Data to be rewritten if an error is reported.</returns>
    ''' <remarks></remarks>
    Public Function InsertIOAuditDataPointMultiple(ByVal auditGroupGuid As System.Nullable(Of System.Guid), _
                                                    ByVal siteID As String, _
                                                    ByVal strNewIOXml As String, _
                                                    ByVal dtmTStamp As Date) _
                                                    As Boolean

        Dim cn As System.Data.IDbConnection = Nothing
        Dim rd As System.Data.IDataReader = Nothing

        Try
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0135", "Cannot InsertIOAuditDataPointMultiple; Cannot open connection")
                Return False
            End If
            ' All records in the XML block go to the database in one sproc call. A False
            ' result covers the whole block, and the caller rewrites the block rather than
            ' individual records.
            Dim cmd As System.Data.IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_InsertIOAuditDataMultipleSTR2")

            With cmd
                .AddNewParameter("@auditGroupID", DbType.Guid, auditGroupGuid, ParameterDirection.Input, ReplaceMinDateWithNull)
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ReplaceEmptyStringWithNull)
                ' The XML is sent as non-Unicode text of unbounded length. An empty string is
                ' sent as NULL.
                .AddNewParameter("@xIOData", DbType.AnsiString, -1, strNewIOXml, ParameterDirection.Input, ReplaceEmptyStringWithNull)
                ' This single timestamp applies to every record in the block.
                .AddNewParameter("@tstamp", DbType.DateTime, dtmTStamp, ParameterDirection.Input, ReplaceMinDateWithNull)
            End With

            'run sproc
            cmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0136", "Cannot insert new IOAuditData records", ex)
            Return False

        Finally
            If rd IsNot Nothing Then rd.Close()
            If cn IsNot Nothing Then cn.Close()
        End Try

    End Function
#End Region

#End Region

#Region "IDisposable Implementation"

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>Free any used resources - alloed by the 'using' block.  </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The class keeps no connection or reader between calls, so there is nothing to
        ' release. The flag only makes repeated calls harmless.
        If Not Me.disposedValue Then
            If disposing Then
            End If

        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>Free any used resources - alloed by the 'using' block.  </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
