Option Strict On

Imports Lantarel.C6.Messages
Imports Lantarel.C6.DBIL.ZZIDbCommandExtensions.ZeroValueReplacementOption
Imports System.Collections.Generic

''' <summary>This holds a class containing the database access methods for the dataDB database.</summary>
''' <remarks></remarks>
Public Class CedarDBData
    Implements ICedarDB
    Implements IDisposable

    ''' <summary>This holds the DBILMain instance that 'owns' this instance; the clss instance that referenced us to give us our connection strings etc.</summary>
    Protected mParent As DBILMain

#Region " Auditing/Tracking Usernames"  'Note that only non-null values are used

    ''' <summary> This contains username that is read when the DBIL.CacheUsernames method is called by the UI (ie C6). </summary>
    ''' <remarks></remarks>
    Protected mUsernameCached As String

#End Region

    ''' <summary> This initialises a new instance of the CedarDBData class. </summary>
    Friend Sub New(ByVal parent As DBILMain)
        ' The parent supplies every connection string. No connection is held between calls;
        ' each method opens and closes its own.
        mParent = parent
    End Sub

#Region "database access command objects"

    ''' <summary>
    ''' One timer serves every GetQARecordsAsXml call made through this instance, whatever the
    ''' site or table.
    ''' </summary>
    Private mobjStatBuilder_GetQARecordsAsXml As New StatisticBuilder

#End Region

#Region " GetQARecordsAsXml"

#Region "  GetQARecordsAsXml - public enums"
    ''' <summary>Indicates which table contains the xml</summary>
    ''' <remarks></remarks>
    Public Enum QATableEnum
        ''' <summary>indicates xml should be loaded from qaDailyData table</summary>
        ''' <remarks></remarks>
        QADaily
        ''' <summary>indicates xml should be loaded from qaTests table</summary>
        ''' <remarks></remarks>
        QATests
    End Enum
#End Region

#Region " GetQARecordsAsXml() "
    ''' <summary>Returns records from qaDailyData or qaTests, returns as XML.</summary>
    ''' <param name="strSiteID">Cedar site to query</param>
    ''' <param name="strTestTypes">optional testTypes field to search for, supports "LIKE" wildcards, use comma to separate list of values</param>
    ''' <param name="lngTable">Table to query</param>
    ''' <param name="dtmFirst">first tStamp to include</param>
    ''' <param name="dtmLast">last tStamp to include, should include time</param>
    ''' <param name="lngTagID">DSS tag to include in search result for QATests data, DSS source tag to include in search result for QADailyData data.</param>
    ''' <param name="lngSourceTagID">DSS tag to include in search result for QATests data, DSS source tag to include in search result for QADailyData data.</param>
    ''' <param name="strParameter">Parameter to search for, eg CO2</param>
    ''' <param name="strSpanScale">spanScale to search for, eg LOW</param>
    ''' <param name="strResult">Result to search for</param>
    ''' <param name="strExpectedQATestType">Expected QATestType attribute, must be present</param>
    ''' <param name="blnIncludeXmlDeclaration">indicates XML result should include declaration header &lt;?xml version="1.0"?&gt;</param>
    ''' <remarks>No constraint on field values may retrieve a very large number of xml documents; size of result set may be a problem.  Filters should provide for fast query.</remarks>
    ''' <returns>nothing on error, records as XML string on success</returns>
    Public Function GetQARecordsAsXml(ByVal strSiteID As String, _
                            ByVal lngTable As QATableEnum, _
                            ByVal dtmFirst As Date, _
                            ByVal dtmLast As Date, _
                Optional ByVal strTestTypes As String = "", _
                Optional ByVal lngTagID As Integer = 0, _
                Optional ByVal lngSourceTagID As Integer = 0, _
                Optional ByVal strParameter As String = "", _
                Optional ByVal strSpanScale As String = "", _
                Optional ByVal strResult As String = "", _
                Optional ByVal strExpectedQATestType As String = "", _
                Optional ByVal blnOnlyReturnNonOkRecords As Boolean = False, _
                Optional ByVal blnOrderByPID As Boolean = False, _
                Optional ByVal blnIncludeXmlDeclaration As Boolean = False _
                 ) As String

        ' This overload always passes False for blnOnlyGetLatestRecord, so it never reaches
        ' the branch that rejects that flag. Note that the Core method takes the tag IDs
        ' before the dates, unlike this signature.
        Return GetQARecordsAsXmlCore(strSiteID, lngTable, lngTagID, lngSourceTagID, strParameter, strSpanScale, strTestTypes, dtmFirst, dtmLast, strResult, strExpectedQATestType, False, blnOnlyReturnNonOkRecords, blnOrderByPID, blnIncludeXmlDeclaration)

    End Function

    ''' <summary>
    ''' Returns Nothing on any failure, and an empty string when the query succeeds but no row
    ''' has content. Callers must test for Nothing, not for an empty string, to detect failure.
    ''' </summary>
    Private Function GetQARecordsAsXmlCore(ByVal siteID As String, _
                ByVal lngTable As QATableEnum, _
                ByVal lngTagID As Integer, _
                ByVal lngSourceTagID As Integer, _
                ByVal strParameter As String, _
                ByVal strSpanScale As String, _
                ByVal strTestTypes As String, _
                ByVal dtmFirst As Date, _
                ByVal dtmLast As Date, _
                ByVal strResult As String, _
                ByVal strExpectedQATestType As String, _
                ByVal blnOnlyGetLatestRecord As Boolean, _
                ByVal blnOnlyReturnNonOkRecords As Boolean, _
                ByVal blnOrderByPID As Boolean, _
                ByVal blnIncludeXmlDeclaration As Boolean _
                ) As String
        'This code plagerised from the GetQARecordsAsXml in CenLIB cenLIBDBAccessMethods.vb

        'NOTE these stored procs have two modes of operation, default for should move to new csp_GetQATestsAsXml2 and delete these now superceeded methods.
        Dim strSprocName As String

        Dim cn As System.Data.IDbConnection = Nothing
        Dim cmd As System.Data.IDbCommand
        Dim rd As System.Data.IDataReader = Nothing
        Dim xmlLatest As Object = Nothing
        Dim htConfigLookupTable As New Dictionary(Of String, ConfigLookupItem)

        ' The initial capacity of 4000 characters is only a starting size; the builder grows
        ' as rows are appended.
        Dim sb As New System.Text.StringBuilder(4000) 'this StringBuilder holds the xml result

        Try

            ' Only QATests reaches the query. QADaily and any other value log an error and
            ' return Nothing without touching the database.
            Select Case lngTable
                Case QATableEnum.QADaily
                    'NOTE This stored proc does not exist, calling code does not seem interested in data from this table.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0144", "Cannot load '" & strTestTypes & "' QA records; not implemented")
                    Return Nothing

                Case QATableEnum.QATests
                    strSprocName = "csp_GetQATestsAsXml"
                    'NOTE This stored proc accepts an optional parameter blnOnlyGetLatestRecord
                    'This option used so xml returned contains a config record in knowing circumstances.  In an ideal world this should be removed since the code should be really generic, but it is not.
                    'NOTE there are also optional paramters to limit the result set to config for a particular item - not currently used
                    'NOTE there is an optional param blnOnlyReturnNonOkRecords, not supported by this method but passed to other overload.
                    If blnOnlyGetLatestRecord Then
                        ' Reached only when the Core method is called with True. The public
                        ' overload above never does this.
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0145", "Cannot load '" & strTestTypes & "' QA records; not implemented")
                        Return Nothing
                    End If

                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0146", "Cannot load '" & strTestTypes & "' QA records; not implemented")
                    Return Nothing
            End Select
            ' Timing covers command setup, the query and the reading of all rows. It is
            ' stopped in the Finally block on every exit.
            mobjStatBuilder_GetQARecordsAsXml.StartTiming(False)
            'get command object
            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strSprocName)

            With cmd
                'setup command object
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ReplaceEmptyStringWithNull)
                ' A tag ID of 0 is sent as NULL, so 0 means no filter on that column. The same
                ' applies to the source tag below.
                .AddNewParameter("@tagID", DbType.Int32, lngTagID, ParameterDirection.Input, ReplaceZeroWithNull)
                .AddNewParameter("@sourceTagID", DbType.Int32, lngSourceTagID, ParameterDirection.Input, ReplaceZeroWithNull)
                ' An empty parameter name is sent as NULL, meaning no filter. Values are
                ' limited to 20 characters.
                .AddNewParameter("@parameter", DbType.AnsiString, 20, strParameter, ParameterDirection.Input, ReplaceEmptyStringWithNull)
                .AddNewParameter("@spanScale", DbType.AnsiString, 10, strSpanScale, ParameterDirection.Input, ReplaceEmptyStringWithNull)
                ' The test types are a comma-separated list that may include LIKE wildcards.
                ' The size is unbounded, so a long list is not truncated.
                .AddNewParameter("@testTypes", DbType.AnsiString, -1, strTestTypes, ParameterDirection.Input, ReplaceEmptyStringWithNull)
                ' DbType.Date carries a date value; both bounds are sent with this type. An
                ' unset date is sent as NULL.
                .AddNewParameter("@firstDate", DbType.Date, dtmFirst, ParameterDirection.Input, ReplaceMinDateWithNull)
                .AddNewParameter("@lastDate", DbType.Date, dtmLast, ParameterDirection.Input, ReplaceMinDateWithNull)
                ' The result filter is limited to 30 characters, and an empty string means no
                ' filter.
                .AddNewParameter("@result", DbType.AnsiString, 30, strResult, ParameterDirection.Input, ReplaceEmptyStringWithNull)
            End With

            'execute sql
            If ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, rd, System.Data.CommandBehavior.Default) = False Then
                ' A failure in the execute helper returns Nothing, never partial XML.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0147", "Cannot load '" & strTestTypes & "' QA records")
                Return Nothing
            End If

            'Wrap the reader as XML, while reading, If an error is encountered, displays the error and moves to the next item
            Do While rd.Read
                ' Each row has its own Try. A row that cannot be read is logged and skipped,
                ' while rows already appended are kept. The result can therefore lack rows
                ' without returning Nothing.
                Try
                    Dim strNewContent As String = ZZIDbDataReaderExtensions.GetStringSafe(rd, 0)
                    ' A null or empty column adds nothing to the result and does not trigger
                    ' the declaration.
                    If strNewContent IsNot Nothing AndAlso strNewContent.Length > 0 Then
                        ' The declaration is written once, before the first non-empty
                        ' fragment. If no row has content, the result is an empty string with
                        ' no declaration.
                        If blnIncludeXmlDeclaration AndAlso sb.Length = 0 Then
                            sb.AppendLine("<?xml version=""1.0""?>")
                        End If
                        ' Fragments are concatenated with no separator and no enclosing
                        ' element. For example, rows "<a/>" and "<b/>" give "<a/><b/>".
                        sb.Append(strNewContent)
                    End If
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0148", "Cannot load xml", ex)
                End Try
            Loop

            Return sb.ToString

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0149", "Cannot load '" & strTestTypes & "' QA records", ex)
            Return Nothing

        Finally
            'close objects
            If rd IsNot Nothing Then rd.Close()
            If cn IsNot Nothing Then cn.Close()
            ' Stopping the timer in the Finally block means every exit path ends the timing,
            ' including exceptions.
            mobjStatBuilder_GetQARecordsAsXml.StopTiming(False)
        End Try

    End Function

#End Region

#End Region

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

        Dim cnNew As System.Data.IDbConnection = Nothing
        Dim rd As System.Data.IDataReader = Nothing
        ' The status object is created before the Try so that the connection-failure,
        ' sproc-failure and exception paths can all return it with an error state.
        Dim objNewBackupStatus = New DbBackupStatusSingle

        Try
            'get connection
            cnNew = GetNewReadWriteConnection(siteID, overrideConnectTimeout)
            ' A missing connection gives ErrorConnectingToDB, distinct from
            ' ErrorCallingStoredProc, so callers can tell where the failure happened.
            If cnNew Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", "Cannot get database backup status; Cannot open connection")
                objNewBackupStatus.SetBackupState(DbBackupStateEnum.ErrorConnectingToDB, Nothing)
                Return objNewBackupStatus
            End If

            'call sproc
            Dim cmd As System.Data.IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cnNew, "csp_GetDBBackupStatus")
            ' This overload of the execute helper takes the already opened connection and no
            ' connection string.
            blnSuccess = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, cnNew, rd, System.Data.CommandBehavior.Default)
            If Not blnSuccess Then
                objNewBackupStatus.SetBackupState(DbBackupStateEnum.ErrorCallingStoredProc, Nothing)
            Else
                ' On success, every status field is read from the reader's current record.
                objNewBackupStatus.LoadObjectFromCurrentRecord(rd)
            End If

            Return objNewBackupStatus

        Catch ex As Exception
            ' Exceptions inside the Try are logged and turned into ErrorOther instead of being
            ' rethrown.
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

#Region "Database connection "

    ''' <summary>CedarDBData Database Description </summary>
    ''' <value>A string containing the database description that is used in celltype connections</value>
    ''' <remarks>This is required to be used by celltype connections e.g. the DBILConnection. 
    ''' It is of the form "DataDB" and must not be changed for backwards compatibility. Especially as we want to maintain the same database name.
    ''' </remarks>
    Public ReadOnly Property DBDescription() As String Implements ICedarDB.DBDescription
        <DebuggerStepThrough()> Get
            Return "DataDB"
        End Get
    End Property

    ''' <summary>
    ''' Gets a connection string to this database for the supplied siteID using value form Cedar/cemsservers.xml
    ''' </summary>
    ''' <param name="siteID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConnectionString(ByVal siteID As String) As String Implements ICedarDB.GetConnectionString

        ' The string is resolved by the parent for each site. Nothing is cached in this class.
        Return mParent.GetConnectionString_DataDB(siteID)
    End Function

    ''' <summary>
    ''' This overload allows a user-defined connect timeout to be specified, instead of using the default from configuration.
    ''' </summary>
    ''' <param name="siteID"></param>
    ''' <param name="overrideConnectTimeout">The time (in seconds) to wait for a connection to the DB to open.
    '''         Can be set to zero to specify infinity.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConnectionString(ByVal siteID As String, _
                                    ByVal overrideConnectTimeout As Integer) As String Implements ICedarDB.GetConnectionString

        Return mParent.GetConnectionString_DataDB(siteID, overrideConnectTimeout)
    End Function


    ''' <summary>
    ''' Gets a new read only connection to this database (opened)
    ''' </summary>
    ''' <param name="siteID">The siteID to set the connection for</param>
    ''' <returns>A new IDBConnection set to the current data database for the selected site </returns>
    ''' <remarks></remarks>
    Public Function GetNewReadOnlyConnection(ByVal siteID As String) As System.Data.IDbConnection Implements ICedarDB.GetNewReadOnlyConnection

        ' The read-only and read/write connections share this connection string. Only the flag
        ' passed to GetNewConnection differs.
        Return ZZDatabaseMethods.GetNewConnection(GetConnectionString(siteID), False)

    End Function

    ''' <summary>
    ''' Gets a new read/write connection to this database (opened)
    ''' </summary>
    ''' <param name="siteID">The siteID to set the connection for</param>
    ''' <returns>A new IDBConnection set to the current data database for the selected site </returns>
    ''' <remarks></remarks>
    Public Function GetNewReadWriteConnection(ByVal siteID As String) As System.Data.IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        Return ZZDatabaseMethods.GetNewConnection(GetConnectionString(siteID), True)
    End Function

    ''' <summary>
    ''' This overload allows a user-specified connect timeout to be specified, instead of using the default from configuration.
    ''' </summary>
    ''' <param name="siteID">The siteID to set the connection for</param>
    ''' <param name="overrideConnectTimeout">The time (in seconds) to wait for a connection to the DB to open.
    '''         Can be set to zero to specify infinity.</param>
    ''' <returns>A new IDBConnection set to the current data database for the selected site </returns>
    ''' <remarks></remarks>
    Public Function GetNewReadWriteConnection(ByVal siteID As String, _
                                    ByVal overrideConnectTimeout As Integer) As System.Data.IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        ' The timeout override is applied by building a different connection string, so it
        ' affects only the connection returned here.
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
#End Region

#Region "IDisposable Implementation"

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>Free any used resources - alloed by the 'using' block.  </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' This class keeps no connection or reader between calls, so there is nothing to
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
