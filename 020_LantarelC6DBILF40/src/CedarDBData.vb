' Two site-scoped database access classes, one for the DataDB and one for the short-term data
' database, each reaching its database through connection strings supplied by its DBILMain parent.
' Every database method follows the same path: get a connection or connection string, build a
' stored-procedure command with typed parameters, execute it, read or load the result, then close
' the reader and connection in a Finally block. The DataDB class turns QA test rows into one XML
' string. Both classes read a backup status, and the short-term class also writes IO audit groups
' and data points. Failures are reported through RaiseMessage and handed back as Nothing, False or
' a status state rather than thrown, so callers must check the return value.
Imports Lantarel.C6.Messages
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Data.SqlClient
Imports System.Data
Imports Lantarel.C6.DBIL.F40.ZZDatabaseMethods

#Region " CedarDBData  "
''' <summary>
''' Targets the DataDB for a site, with every connection string taken from the parent's DataDB
''' methods. It owns no unmanaged resources; connections are opened and closed inside each method
''' call.
''' </summary>
Public Class CedarDBData
    Implements ICedarDB
    Implements IDisposable

    ''' <summary>
    ''' Set once by the Friend constructor, so only code in this assembly can create the class.
    ''' Every connection string and connection comes through it.
    ''' </summary>
    Protected mParent As DBILMain
    Protected mUsernameCached As String

#Region " Constructors  "
    Friend Sub New(parent As DBILMain)
        Me.mParent = parent
    End Sub
#End Region 'Constructors

    ''' <summary>
    ''' Tests shares QATests' value, so a caller passing Tests reaches the QATests branch of the
    ''' Select Case; QADaily is always refused.
    ''' </summary>
    Public Enum QATableEnum
        QADaily
        QATests
        Tests = QATests
    End Enum

#Region " GetQARecordsAsXml  "
    'This function handles requests from CEDAR for one site.
    Public Overloads Function GetQARecordsAsXml( _
      ByVal strSiteID As String, _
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

        ' Forwards with blnOnlyGetLatestRecord fixed at False, so the core's latest-record refusal
        ' is never reached from this overload. The argument order differs between the two
        ' signatures (dates before test types here, test types before dates in the core), so keep
        ' it matched when editing either one.
        Return GetQARecordsAsXmlCore(strSiteID, lngTable, lngTagID, lngSourceTagID, strParameter, strSpanScale, strTestTypes, _
                                    dtmFirst, dtmLast, strResult, strExpectedQATestType, False, blnOnlyReturnNonOkRecords, blnOrderByPID, blnIncludeXmlDeclaration)

    End Function

    ''' <summary>
    ''' Returns the concatenated XML on success, an empty string when no row has text, and Nothing
    ''' on any reported failure, so callers can tell "no data" from "error".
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
                                          ByVal blnIncludeXmlDeclaration As Boolean) As String

        Dim objConnection As System.Data.IDbConnection = Nothing
        Dim cmdCustom As System.Data.IDbCommand
        Dim objDataReader As System.Data.IDataReader = Nothing
        Dim objResult As Object = Nothing
        Dim dictLookupItems As New Dictionary(Of String, ConfigLookupItem)
        Dim strProcNameCore As String
        Dim objSB As New System.Text.StringBuilder(4000)

        Try
            ' Only QATests (or its alias Tests) goes on to the database; each other case raises
            ' its own message code and returns Nothing without building a command.
            Select Case lngTable
                Case QATableEnum.QADaily
                    RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0144", String.Format("Cannot load '{0}' QA records; not implemented", strTestTypes))
                    Return Nothing
                Case QATableEnum.QATests
                    strProcNameCore = "csp_GetQATestsAsXml"
                    If blnOnlyGetLatestRecord Then
                        RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0145", String.Format("Cannot load '{0}' QA records; not implemented", strTestTypes))
                        Return Nothing
                    End If
                Case Else
                    RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0146", String.Format("Cannot load '{0}' QA records; not implemented", strTestTypes))
                    Return Nothing
            End Select

            ' Paired with StopTiming in the Finally, so the statistic covers command setup,
            ' execution and reading, whichever path exits.
            mobjStatBuilder_GetQARecordsAsXml.StartTiming(False)
            ' objConnection is still Nothing here; the connection string for the site is handed to
            ' the execute call below, not to the command builder.
            cmdCustom = ZZDatabaseMethods.GetNewCommandForStoredProcedure(objConnection, strProcNameCore)

            With cmdCustom
                ' The replacement options send "no value" inputs as database nulls: an empty
                ' string, a zero ID or Date.MinValue. For example, the optional default lngTagID
                ' of 0 goes to @tagID as null, not as 0.
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@tagID", DbType.Int32, lngTagID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceZeroWithNull)
                .AddNewParameter("@sourceTagID", DbType.Int32, lngSourceTagID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceZeroWithNull)
                .AddNewParameter("@parameter", DbType.AnsiString, clngDBFieldLength_QA_Parameter, strParameter, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@spanScale", DbType.AnsiString, clngDBFieldLength_QA_SpanScale, strSpanScale, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' Size -1 is used for the test-type list, as it is for other long text values in
                ' this file. The other string parameters use fixed lengths: 10 for siteID and
                ' named constants for the QA field lengths.
                .AddNewParameter("@testTypes", DbType.AnsiString, -1, strTestTypes, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' Both bounds are typed DbType.Date, unlike the DbType.DateTime stamps in the
                ' insert methods; a default Date (MinValue) is sent as null.
                .AddNewParameter("@firstDate", DbType.Date, dtmFirst, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@lastDate", DbType.Date, dtmLast, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@result", DbType.AnsiString, clngDBFieldLength_QA_Result, strResult, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
            End With

            ' A False return raises code 0147 and returns Nothing; the Finally still closes
            ' whatever reader or connection was assigned.
            If Not ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmdCustom, GetConnectionString(siteID), objConnection, objDataReader, CommandBehavior.Default) Then
                RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0147", String.Format("Cannot load '{0}' QA records", strTestTypes))
                Return Nothing
            End If

            Dim strXml As String

            ' Each row's first column is taken as an XML fragment and appended with no separator
            ' or root element. Null or empty fragments are skipped. The declaration is written
            ' only before the first non-empty fragment, because the builder is empty only then.
            ' Example: rows "<a/>", null and "<b/>" with the declaration flag set give the
            ' declaration line, then "<a/><b/>".
            While objDataReader.Read
                ' A bad row raises code 0148 and the loop goes on to the next row, so the returned
                ' string can lack rows without the method failing.
                Try
                    strXml = objDataReader.GetStringSafe(0)
                    If String.IsNullOrEmpty(strXml) = False Then
                        If blnIncludeXmlDeclaration AndAlso objSB.Length = 0 Then objSB.AppendLine("<?xml version=""1.0""?>")

                        objSB.Append(strXml)
                    End If

                Catch ex As Exception
                    RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0148", "Cannot load xml", ex)
                End Try
            End While

            ' With no rows, or only empty ones, this is an empty string even when the declaration
            ' flag is set, because the declaration is added only alongside a fragment.
            Return objSB.ToString()

        Catch ex As Exception
            ' Any other exception, from building parameters through reading, is reported and
            ' turned into Nothing.
            RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0149", String.Format("Cannot load '{0}' QA records", strTestTypes), ex)
            Return Nothing
        Finally
            ' The reader is closed before its connection.
            If objDataReader IsNot Nothing Then objDataReader.Close()
            If objConnection IsNot Nothing Then objConnection.Close()

            mobjStatBuilder_GetQARecordsAsXml.StopTiming(False)
        End Try

    End Function

    ''' <summary>
    ''' One StatisticBuilder per instance, created by the field initializer, so it already exists on
    ''' the first call.
    ''' </summary>
    Private mobjStatBuilder_GetQARecordsAsXml As New StatisticBuilder

#End Region

    'SECM-424 - This is the same code used by GetDBBackupStatus for LTDB - moved here so
    'we can can remove this from LT_DB. This can be accessed from a global connection, DATA_DB
    'or DATA_DB_SHORT_TERm.
    Public Function GetDBBackupStatus(siteID As String, overrideConnectTimeout As Integer) As DbBackupStatusSingle
        ' Every exit path returns the dbBackupStatus created here, never Nothing; failures are
        ' recorded in its state instead.
        Dim blnSuccess As Boolean = True
        Dim objConnection As IDbConnection = Nothing
        Dim objDataReader As System.Data.IDataReader = Nothing
        Dim dbBackupStatus As New DbBackupStatusSingle

        Try
            ' Uses the overload with the timeout override, so a slow or unreachable server is
            ' given the caller's timeout rather than the default one.
            objConnection = Me.GetNewReadWriteConnection(siteID, overrideConnectTimeout)
            ' A Nothing connection is reported and recorded as ErrorConnectingToDB; the procedure
            ' is never called.
            If objConnection Is Nothing Then
                RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0000", "Cannot get database backup status; Cannot open connection")
                dbBackupStatus.SetBackupState(DbBackupStateEnum.ErrorConnectingToDB, Nothing)
                Return dbBackupStatus
            End If

            Dim cmd As IDbCommand = GetNewCommandForStoredProcedure(objConnection, "csp_GetDBBackupStatus")
            ' This overload of the execute call runs on the connection opened above, with no
            ' separate connection string.
            blnSuccess = ExecuteCommandAndReturnDataReader(cmd, objConnection, objDataReader, CommandBehavior.Default)

            ' A failed call is recorded as ErrorCallingStoredProc; otherwise the status object
            ' fills itself from the reader's current record.
            If blnSuccess = False Then
                dbBackupStatus.SetBackupState(DbBackupStateEnum.ErrorCallingStoredProc, Nothing)
            Else
                dbBackupStatus.LoadObjectFromCurrentRecord(objDataReader)
            End If

            Return dbBackupStatus
        Catch ex As Exception
            ' Any exception, including one while loading the record, becomes ErrorOther; the
            ' Finally still closes the reader and connection.
            RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0000", "Cannot get database backup status", ex)
            dbBackupStatus.SetBackupState(DbBackupStateEnum.ErrorOther, Nothing)
            Return dbBackupStatus
        Finally
            If objDataReader IsNot Nothing Then
                objDataReader.Close()
            End If
            If objConnection IsNot Nothing Then
                objConnection.Close()
            End If
        End Try
    End Function

#Region " DataDB equivalents of LT_DB methods  "

    ''' <summary>
    ''' A fixed label that tells this implementation from the short-term one, which returns
    ''' "DataDBShortTerm".
    ''' </summary>
    Public ReadOnly Property DBDescription As String Implements ICedarDB.DBDescription
        <DebuggerStepThrough()>
        Get
            Return "DataDB"
        End Get
    End Property

    '--------------------------------------------------------------------------------

    Public Function GetConnectionString(siteID As String) As String Implements ICedarDB.GetConnectionString
        ' The site ID picks the per-site DataDB connection string from the parent.
        Return Me.mParent.GetConnectionString_DataDB(siteID)
    End Function

    Public Function GetConnectionString(siteID As String, overrideConnectTimeout As Integer) As String Implements ICedarDB.GetConnectionString
        Return Me.mParent.GetConnectionString_DataDB(siteID, overrideConnectTimeout)
    End Function

    Public Function GetNewReadOnlyConnection(siteID As String) As System.Data.IDbConnection Implements ICedarDB.GetNewReadOnlyConnection
        ' The read-only and read-write connections use the same connection string; only the
        ' Boolean passed to GetNewConnection differs.
        Return GetNewConnection(GetConnectionString(siteID), False)
    End Function

    Public Function GetNewReadWriteConnection(siteID As String) As System.Data.IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        Return GetNewConnection(GetConnectionString(siteID), True)
    End Function

    ''' <summary>
    ''' Only the read-write path has a timeout-override overload; GetDBBackupStatus relies on it.
    ''' </summary>
    Public Function GetNewReadWriteConnection(siteID As String, overrideConnectTimeout As Integer) As System.Data.IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        Return GetNewConnection(GetConnectionString(siteID, overrideConnectTimeout), True)
    End Function

    'SECM-424
    Public ReadOnly Property Parent As DBILMain
        <DebuggerStepThrough()>
        Get
            ' Exposes the same DBILMain given to the constructor.
            Return Me.mParent
        End Get
    End Property

#End Region


#Region "IDisposable Support"
    ''' <summary>
    ''' Set on the first Dispose call and never cleared.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' No fields hold disposable resources, so disposing only marks the instance; connections
        ' are closed inside each method.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Keeps the standard dispose pattern shape; no finalizer is declared in this class.
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class

#End Region

#Region " CedarDBDataShortTerm  "

''' <summary>This class relates to tables in the CEMS_DATA_yymmdd_ShortTerm database, which is created
''' at system install and created by a regular scheduled task.</summary>
Public Class CedarDBDataShortTerm
    Implements ICedarDB
    Implements IDisposable

    ''' <summary>
    ''' Plays the same role as in CedarDBData, but connection strings come from the parent's
    ''' short-term database methods.
    ''' </summary>
    Protected mParent As DBILMain
    Protected mUsernameCached As String

#Region " Constructors  "
    ''' <summary>
    ''' Friend constructor, so instances come only from code in this assembly, normally the parent.
    ''' </summary>
    Friend Sub New(parent As DBILMain)
        Me.mParent = parent
    End Sub
#End Region 'Constructors

    Public ReadOnly Property DBDescription As String Implements ICedarDB.DBDescription
        <DebuggerStepThrough()>
        Get
            ' Distinguishes this implementation from the DataDB one in messages or logs that show
            ' DBDescription.
            Return "DataDBShortTerm"
        End Get
    End Property

    '--------------------------------------------------------------------------------

    Public Function GetConnectionString(siteID As String) As String Implements ICedarDB.GetConnectionString
        ' The site ID selects the short-term database connection string from the parent.
        Return Me.mParent.GetConnectionString_DataShortTermDB(siteID)
    End Function

    Public Function GetConnectionString(siteID As String, overrideConnectTimeout As Integer) As String Implements ICedarDB.GetConnectionString
        Return Me.mParent.GetConnectionString_DataShortTermDB(siteID, overrideConnectTimeout)
    End Function


    Public Function GetNewReadOnlyConnection(siteID As String) As System.Data.IDbConnection Implements ICedarDB.GetNewReadOnlyConnection
        ' As in CedarDBData, the read-only and read-write connections differ only in the Boolean
        ' given to GetNewConnection.
        Return GetNewConnection(GetConnectionString(siteID), False)
    End Function

    Public Function GetNewReadWriteConnection(siteID As String) As System.Data.IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        Return GetNewConnection(GetConnectionString(siteID), True)
    End Function


    Public Function GetNewReadWriteConnection(siteID As String, overrideConnectTimeout As Integer) As System.Data.IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        ' The timeout override is available only for read-write connections, matching the DataDB
        ' class.
        Return GetNewConnection(GetConnectionString(siteID, overrideConnectTimeout), True)
    End Function


    Public ReadOnly Property Parent As DBILMain
        <DebuggerStepThrough()>
        Get
            ' Returns the parent captured by the constructor.
            Return Me.mParent
        End Get
    End Property


    'SECM-424 - This is the same code used by GetDBBackupStatus for LTDB - moved here so
    'we can can remove this from LT_DB. This can be accessed from a global connection, DATA_DB
    'or DATA_DB_SHORT_TERm.
    Public Function GetDBBackupStatus(siteID As String, overrideConnectTimeout As Integer) As DbBackupStatusSingle
        ' The same flow as the DataDB version, but run against the short-term database for the
        ' site; it always returns a status object.
        Dim blnSuccess As Boolean = True
        Dim objConnection As IDbConnection = Nothing
        Dim objDataReader As System.Data.IDataReader = Nothing
        Dim dbBackupStatus As New DbBackupStatusSingle

        Try
            ' The override timeout applies only to this connection; the other methods in this
            ' class use the default timeout.
            objConnection = Me.GetNewReadWriteConnection(siteID, overrideConnectTimeout)
            If objConnection Is Nothing Then
                RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0000", "Cannot get database backup status; Cannot open connection")
                dbBackupStatus.SetBackupState(DbBackupStateEnum.ErrorConnectingToDB, Nothing)
                Return dbBackupStatus
            End If

            Dim cmd As IDbCommand = GetNewCommandForStoredProcedure(objConnection, "csp_GetDBBackupStatus")
            blnSuccess = ExecuteCommandAndReturnDataReader(cmd, objConnection, objDataReader, CommandBehavior.Default)

            ' A failed call records ErrorCallingStoredProc; otherwise the record is loaded from
            ' the reader.
            If blnSuccess = False Then
                dbBackupStatus.SetBackupState(DbBackupStateEnum.ErrorCallingStoredProc, Nothing)
            Else
                dbBackupStatus.LoadObjectFromCurrentRecord(objDataReader)
            End If

            Return dbBackupStatus
        Catch ex As Exception
            ' Unexpected exceptions become ErrorOther, and the Finally still closes both objects.
            RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0000", "Cannot get database backup status", ex)
            dbBackupStatus.SetBackupState(DbBackupStateEnum.ErrorOther, Nothing)
            Return dbBackupStatus
        Finally
            If objDataReader IsNot Nothing Then
                objDataReader.Close()
            End If
            If objConnection IsNot Nothing Then
                objConnection.Close()
            End If
        End Try
    End Function

#Region " InsertNewIOAuditGroup / InsertIOAuditDataPoint  (incomplete)"

    'NOT ACTIVE
    Function InsertNewIOAuditGroup(ByVal siteID As String, ByVal dtmTStamp As Date, _
                                    ByVal xValue As String) As System.Nullable(Of System.Guid)

        ' Returns the Guid from the first result row, or Nothing when the connection fails,
        ' execution fails, no row comes back, or an exception is raised.
        Dim objConnection As System.Data.IDbConnection = Nothing
        Dim objDataReader As System.Data.IDataReader = Nothing
        Dim guidResult As System.Nullable(Of System.Guid) = Nothing

        Try
            ' A connection is opened here, and the site's connection string is also passed to the
            ' execute call below.
            objConnection = Me.GetNewReadWriteConnection(siteID)
            If objConnection Is Nothing Then
                RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0131", "Cannot InsertNewIOAuditGroup; Cannot open connection")
                Return Nothing
            End If

            Dim cmd As System.Data.IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(objConnection, "csp_InsertNewIOAuditGroupST")

            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' Typed DbType.DateTime, so the time of day is sent; Date.MinValue goes as null.
                .AddNewParameter("@tstamp", DbType.DateTime, dtmTStamp, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                ' Size -1 is used for the free-text value, as for other long strings in this file.
                .AddNewParameter("@xValue", DbType.AnsiString, -1, xValue, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)

            End With

            ' An execute failure returns Nothing without raising its own message.
            If Not ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), objConnection, objDataReader, CommandBehavior.Default) Then
                Return Nothing
            End If

            ' Only the first row is used: its Guid is taken from column 0, the reader is closed at
            ' once, and the loop is left.
            While objDataReader.Read
                Dim guidValue As System.Nullable(Of System.Guid) = objDataReader.GetGuidSafe(0)
                objDataReader.Close()
                guidResult = guidValue
                Exit While
            End While

            Return guidResult
        Catch ex As Exception
            RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0132", "Cannot InsertNewIOAuditGroup.", ex)
            Return Nothing
        Finally
            If objConnection IsNot Nothing Then objConnection.Close()
        End Try
    End Function

    'NOT ACTIVE
    Function InsertIOAuditDataPoint(ByVal auditGroupGuid As System.Nullable(Of Guid), ByVal siteID As String, _
                                      ByVal strIOID As String, ByVal dtmTStamp As Date, _
                                      ByVal nValue As System.Nullable(Of Decimal), ByVal xValue As String) As Boolean

        Dim objConnection As IDbConnection = Nothing
        Dim objDataReader As System.Data.IDataReader = Nothing

        Try
            ' The command runs on this opened connection through ExecuteNonQuery, so success means
            ' the call returned without an exception.
            objConnection = Me.GetNewReadWriteConnection(siteID)
            If objConnection Is Nothing Then
                RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0133", "Cannot InsertIOAuditDataPoint; Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand = GetNewCommandForStoredProcedure(objConnection, "csp_InsertIOAuditDataST")

            With cmd

                ' The group Guid is passed as the caller supplied it, with no check that it names
                ' an existing group.
                .AddNewParameter("@auditGroupID", DbType.Guid, auditGroupGuid, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@ioID", DbType.AnsiString, 50, strIOID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@tstamp", DbType.DateTime, dtmTStamp, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                ' Precision 19 and scale 7 allow at most 12 digits before the decimal point and 7
                ' after, for example 123456789012.1234567. Unlike the other parameters, no
                ' null-replacement option is given here.
                .AddNewParameter("@nValue", DbType.Decimal, nValue, CByte(19), CByte(7), ParameterDirection.Input)
                .AddNewParameter("@xValue", DbType.AnsiString, -1, xValue, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
            End With

            ' Returns True once the call completes; the affected row count is not checked.
            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            ' Any exception during setup or execution is reported as code 0134 and returned as
            ' False.
            RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0134", "Cannot InsertIOAuditDataPoint", ex)
            Return False
        Finally
            If objDataReader IsNot Nothing Then
                objDataReader.Close()
            End If

            If objConnection IsNot Nothing Then
                objConnection.Close()
            End If
        End Try
    End Function

    'NOT ACTIVE
    Function InsertIOAuditDataPoint2(ByVal objIOAuditDataPoint As IOAuditDataPoint) As Boolean
        ' A Nothing argument returns False without raising a message, unlike the failure paths
        ' inside InsertIOAuditDataPoint.
        If objIOAuditDataPoint Is Nothing Then Return False
        With objIOAuditDataPoint
            ' Passes the object's fields in the positional order the explicit overload expects.
            Return Me.InsertIOAuditDataPoint(.AuditGroupGUID, .SiteID, .IOID, .TStamp, .NValue, .XValue)
        End With
    End Function

    'NOT ACTIVE
    Function InsertIOAuditDataPointMultiple(ByVal auditGroupGuid As System.Nullable(Of Guid), ByVal siteID As String, _
                                      ByVal strNewIOXml As String, ByVal dtmTStamp As Date) As Boolean
        ' Sends many data points in one call as an XML string; they all share the one group Guid,
        ' site and timestamp.
        Dim objConnection As IDbConnection = Nothing
        Dim objDataReader As System.Data.IDataReader = Nothing

        Try
            objConnection = Me.GetNewReadWriteConnection(siteID)
            If objConnection Is Nothing Then
                RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0135", "Cannot InsertIOAuditDataPointMultiple; Cannot open connection")
                Return False
            End If

            ' A single ExecuteNonQuery covers the whole XML batch, so the result is one True or
            ' False for all of the points together.
            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(objConnection, "csp_InsertIOAuditDataMultipleSTR2")
            With cmd
                .AddNewParameter("@auditGroupID", DbType.Guid, auditGroupGuid, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' Size -1 is used for the XML text, matching the other long string parameters; an
                ' empty string is sent as null.
                .AddNewParameter("@xIOData", DbType.AnsiString, -1, strNewIOXml, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@tstamp", DbType.DateTime, dtmTStamp, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With

            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            ' Any exception is reported as code 0136 and returned as False; the Finally still
            ' closes the connection.
            RaiseMessage(SeverityLevel.ErrorMessage, "C6DBIL-0136", "Cannot insert new IOAuditData records", ex)
            Return False
        Finally
            If objDataReader IsNot Nothing Then
                objDataReader.Close()
            End If
            If objConnection IsNot Nothing Then
                objConnection.Close()
            End If
        End Try

    End Function

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Records that Dispose has already run, so repeated calls do nothing more.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Like CedarDBData, this class holds no disposable fields, so disposing only marks the
        ' instance.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Matches the standard pattern; no finalizer is declared in this class.
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class

#End Region
