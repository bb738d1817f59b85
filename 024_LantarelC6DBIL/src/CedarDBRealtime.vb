' Realtime database access that turns ICedarDB calls into stored-procedure calls against a
' per-site SQL Server database. It covers current health values, current IO values, queued
' messages, the sync log, purging of old messages and backup status. Each operation gets a
' connection string for the site ID from the parent DBILMain, builds a stored-procedure command
' with typed parameters, and then either executes it or streams its rows through a Load...IntoList
' helper that maps each row with a Load...FromCurrentRecord function. Failures are reported
' through MessageRaising with a numbered code and returned as False, Nothing or an error state
' rather than rethrown. Timed operations start a StatisticBuilder before their Try and stop it in
' the Finally.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

Imports Lantarel.C6.Messages


''' <summary>
''' One instance serves every site; the site ID passed to each call picks the connection string, so
''' the class keeps no per-site state beyond the shared timing builders.
''' </summary>
Public Class CedarDBRealtime
    Implements ICedarDB, System.IDisposable
#Region "Member variables - Declarations"
    ''' <summary>
    ''' Set only by the constructor. Every connection string is resolved through it, so a Nothing
    ''' parent would make the first database call fail with a NullReferenceException, which the
    ''' calling method's Catch reports.
    ''' </summary>
    Protected mParent As DBILMain


#End Region

#Region "Properties"


    ''' <summary>
    ''' Fixed label for this implementation of ICedarDB; callers can use it to tell this database
    ''' from other ICedarDB implementations.
    ''' </summary>
    Public ReadOnly Property DBDescription() As String Implements ICedarDB.DBDescription
        <DebuggerStepThrough()> Get
            Return "RealtimeDB"
        End Get
    End Property

    ''' <summary>
    ''' Delegates entirely to the parent, so the connection rules for the realtime database live in
    ''' DBILMain and not here.
    ''' </summary>
    Public Function GetConnectionString(ByVal siteID As String) As String Implements ICedarDB.GetConnectionString
        Return mParent.GetConnectionString_RealtimeDB(siteID)
    End Function

    ''' <summary>
    ''' Same as the one-argument overload but passes a connect timeout for the parent to apply;
    ''' GetCurrentHealthRecordsCore and GetDBBackupStatus use it to bound how long opening a
    ''' connection may take.
    ''' </summary>
    Public Function GetConnectionString(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As String Implements ICedarDB.GetConnectionString
        Return mParent.GetConnectionString_RealtimeDB(siteID, overrideConnectTimeout)
    End Function

    ''' <summary>
    ''' Passes False as the second argument to GetNewConnection; the data methods in this class do
    ''' not call this overload, they all use read-write connections, including the ones that only
    ''' read.
    ''' </summary>
    Public Function GetNewReadOnlyConnection(ByVal siteID As String) As IDbConnection Implements ICedarDB.GetNewReadOnlyConnection
        Return GetNewConnection(GetConnectionString(siteID), False)
    End Function
    ''' <summary>
    ''' Passes True to GetNewConnection; callers treat a Nothing result as "already reported" and
    ''' raise only their own follow-up message.
    ''' </summary>
    Public Function GetNewReadWriteConnection(ByVal siteID As String) As IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        Return GetNewConnection(GetConnectionString(siteID), True)
    End Function
    ''' <summary>
    ''' Timeout-aware variant; the timeout changes only the connection string, and the True flag is
    ''' the same as in the overload above.
    ''' </summary>
    Public Function GetNewReadWriteConnection(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        Return GetNewConnection(GetConnectionString(siteID, overrideConnectTimeout), True)
    End Function

    '''<summary> The Parent Configuration object. </summary>
    Public ReadOnly Property Parent() As DBILMain Implements ICedarDB.Parent
        <DebuggerStepThrough()> Get
            Return mParent
        End Get
    End Property
#End Region

#Region "Current Health functions"

    ''' <summary>
    ''' Timing accumulators shared by all calls on this instance; the constructor creates them and
    ''' gives each a description beginning with a message code.
    ''' </summary>
    Private mobjStatBuilder_UpdateCurrentHealthMultiple As StatisticBuilder
    Private mobjStatBuilder_GetCurrentHealthBasicCore As StatisticBuilder


    'Updates CurrentHealth records (all fields), and add new records if necessary,
    'from xml document.
    Public Function UpdateCurrentHealthMultiple(ByVal siteID As String, ByVal xmlToWrite As String) As Boolean Implements ICedarDB.UpdateCurrentHealthMultiple
        ' Starts True and is cleared only when the stored procedure itself fails; setup failures
        ' return False straight away instead.
        Dim success As Boolean = True
        Dim cn As IDbConnection = Nothing

        ' Started before the outer Try so that the outer Finally stops the timer on every exit
        ' path, including the early Return False when no connection opens.
        mobjStatBuilder_UpdateCurrentHealthMultiple.StartTiming(False)
        Try
            Try
                ' A Nothing connection means GetNewConnection has already raised its own message;
                ' this method adds code 0151 so the log shows which operation was affected.
                cn = GetNewReadWriteConnection(siteID)
                If cn Is Nothing Then
                    'error message already raised
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0151", "Cannot update CurrentHealth records; Cannot open connection")
                    Return False
                End If

                Dim cmd As IDbCommand
                cmd = GetNewCommandForStoredProcedure(cn, "csp_UpdateCurrentHealthMultiple")
                With cmd
                    ' Site IDs longer than 10 ANSI characters do not fit this parameter; an empty
                    ' site ID is sent as NULL because of the ReplaceEmptyStringWithNull option.
                    .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                    ' The whole batch of health records goes as one XML document, so the stored
                    ' procedure updates existing rows and inserts new ones in a single round trip.
                    .AddNewParameter("@xData", DbType.Xml, xmlToWrite, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                End With

                Try
                    ' An execution failure is logged as 0152 and returns False, but it is kept
                    ' apart from setup failures so the Finally below can still close the
                    ' connection first.
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0152", "Cannot update CurrentHealth records; Cannot execute stored procedure.", ex)
                    success = False 'this error isn't bad enough to abort
                Finally
                    ' Setting cn to Nothing after closing it stops the outer Finally from closing
                    ' the same connection a second time.
                    cn.Close()
                    cn = Nothing
                End Try

            Catch ex As Exception
                ' Reached for failures while building the command, for example a parameter that
                ' cannot be added; the outer Finally still stops the timer.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0153", "Cannot update CurrentHealth records.", ex)
                Return False 'this error should abort
            End Try

        Finally
            ' The False argument matches the StartTiming call, so this measurement is not counted
            ' as net throughput.
            mobjStatBuilder_UpdateCurrentHealthMultiple.StopTiming(False) 'false = not in terms of estimating net throughput
            If cn IsNot Nothing Then cn.Close()
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Discards the server clock and passes 0 as the connect timeout; callers that need the
    ''' database time must use the three-argument overload.
    ''' </summary>
    Public Function GetCurrentHealthRecords(ByVal siteID As String) As System.Collections.Generic.IDictionary(Of String, RealtimeCurrentHealthBasic) Implements ICedarDB.GetCurrentHealthRecords
        Dim dtmDummyClock As Date = Nothing
        Return GetCurrentHealthRecordsCore(siteID, dtmDummyClock, 0)
    End Function
    ''' <summary>
    ''' serverClock is an output; it becomes Date.MinValue (Nothing) when the clock could not be
    ''' read, so callers should check for that before using it.
    ''' </summary>
    Public Function GetCurrentHealthRecords(ByVal siteID As String, <Out()> ByRef serverClock As Date, ByVal overrideConnectTimeout As Integer) As System.Collections.Generic.IDictionary(Of String, RealtimeCurrentHealthBasic) Implements ICedarDB.GetCurrentHealthRecords
        Return GetCurrentHealthRecordsCore(siteID, serverClock, overrideConnectTimeout)
    End Function


    ''' <summary>
    ''' Returns a dictionary of health records keyed by ItemName, a partial or empty dictionary when
    ''' row loading failed, or Nothing when the connection or command setup failed.
    ''' </summary>
    Private Function GetCurrentHealthRecordsCore(ByVal siteID As String, <Out()> ByRef serverClock As Date, ByVal overrideConnectTimeout As Integer) As System.Collections.Generic.IDictionary(Of String, RealtimeCurrentHealthBasic)
        Dim cn As IDbConnection = Nothing
        Dim records As System.Collections.Generic.IDictionary(Of String, RealtimeCurrentHealthBasic) = Nothing

        ' Cleared before anything else so that every early return leaves the out parameter with a
        ' defined value.
        serverClock = Nothing
        mobjStatBuilder_GetCurrentHealthBasicCore.StartTiming(False)
        Try
            ' Uses the timeout overload, so a caller that passes a short timeout gets a quick
            ' failure and Nothing when the server cannot be reached.
            cn = GetNewReadWriteConnection(siteID, overrideConnectTimeout)
            If cn Is Nothing Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0155", "Cannot load CurrentHealth records; Cannot open connection")
                Return Nothing
            End If

            Dim cmd As IDbCommand = GetNewCommandForStoredProcedure(cn, "csp_GetCurrentHealth_Basic")
            Dim par2 As SqlParameter
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' @clock is an output-only parameter; Date.MinValue is just a placeholder input
                ' value, and the stored procedure supplies the real server time.
                .AddNewParameter("@clock", DbType.DateTime, Date.MinValue, ParameterDirection.Output, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With
            ' The cast assumes the command is a SqlCommand, so it holds SqlParameter objects; the
            ' reference is kept because the output value can only be read after the command has
            ' run.
            par2 = CType(cmd.Parameters("@clock"), SqlParameter)

            ' The loader closes both the reader and the connection in its Finally. With a
            ' SqlCommand, output parameters such as @clock are filled in only after the reader is
            ' closed, which is why the clock is read after this call and not before.
            If Not LoadCurrentHealthRecordsIntoList(siteID, cn, cmd, records) Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0156", "Cannot load CurrentHealth records.")
                'just keep going - return empty list
            End If

            Try
                ' If the procedure left @clock as DBNull, CDate throws, the Catch logs 0165 and
                ' the clock stays Nothing, but the records already loaded are still returned.
                serverClock = CDate(par2.Value)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0165", "Cannot get server clock from csp_GetCurrentHealth_Basic stored proc", ex)
                serverClock = Nothing
                'keep going
            End Try

            ' On a load failure this is whatever the loader managed to add before it stopped, not
            ' Nothing, so callers cannot tell a failed load from a site with no rows.
            Return records

        Catch ex As Exception
            ' Passes only the exception message, not the exception object, unlike most other
            ' handlers in this class.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0157", "Cannot load CurrentHealth records.", New String() {ex.Message})
            Return Nothing 'this error should abort
        Finally
            mobjStatBuilder_GetCurrentHealthBasicCore.StopTiming(False) 'false = not in terms of estimating net throughput
            ' Closing here is a second close on a connection the loader has already closed
            ' whenever the loader ran.
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Fills a dictionary keyed by ItemName from the command's rows. It creates the dictionary when
    ''' records is Nothing, which is why the parameter is ByRef.
    ''' </summary>
    Private Function LoadCurrentHealthRecordsIntoList(ByVal siteID As String, ByVal cn As IDbConnection, _
            ByVal cmd As IDbCommand, ByRef records As System.Collections.Generic.IDictionary(Of String, RealtimeCurrentHealthBasic)) As Boolean

        Dim dr As IDataReader = Nothing
        Try
            ' Created before the command runs, so even an immediate failure hands back an empty
            ' dictionary rather than Nothing.
            If records Is Nothing Then
                records = New Dictionary(Of String, RealtimeCurrentHealthBasic)
            End If

            ' The helper runs the command and returns the reader through dr; a False result means
            ' it has already raised its own message.
            If Not ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, dr, CommandBehavior.Default) Then
                'error message already raised
                Return False
            End If

            ' Rows are mapped one at a time; a row that maps to Nothing is skipped rather than
            ' treated as an error.
            While dr.Read()
                Dim thisObj As RealtimeCurrentHealthBasic = LoadCurrentHealthRecordObjectFromCurrentRecord(siteID, dr)

                If thisObj IsNot Nothing Then
                    ' Dictionary.Add throws on a duplicate key. If two rows share an ItemName, for
                    ' example two rows named "Disk", the second row raises 0158, reading stops,
                    ' and the entries added so far are all the caller receives.
                    records.Add(thisObj.ItemName, thisObj)
                End If
            End While

            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0158", "Cannot load CurrentHealth records.", ex)
            Return False 'this error should abort
        Finally
            If dr IsNot Nothing Then dr.Close()
            ' Closes the caller's connection as well, so the caller must not use the connection
            ' for anything else after this returns.
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function


    ''' <summary>
    ''' Maps the current row by column position (0 name, 1 ok flag, 2 value, 3 expired flag, 4
    ''' affects-site flag), so a change to the stored procedure's column order changes the mapping
    ''' silently.
    ''' </summary>
    Private Function LoadCurrentHealthRecordObjectFromCurrentRecord(ByVal siteID As String, ByVal dr As IDataReader) As RealtimeCurrentHealthBasic
        Dim thisObj As New RealtimeCurrentHealthBasic(siteID)

        With thisObj
            ' This becomes the dictionary key, so it must be non-null and unique across the result
            ' set for the add in the loader to succeed.
            .ItemName = dr.GetStringSafe(0)
            ' A NULL bit column reads as Nothing, and GetValueOrDefault turns it into False; the
            ' same applies to the other two flags below.
            .IsOk = dr.GetBooleanSafe(1).GetValueOrDefault()
            .ItemValue = dr.GetStringSafe(2)
            .IsExpired = dr.GetBooleanSafe(3).GetValueOrDefault()
            .AffectsSiteHealth = dr.GetBooleanSafe(4).GetValueOrDefault()
        End With

        Return thisObj
    End Function


#End Region 'Current Health

#Region "CurrentIO"

    ''' <summary>
    ''' Created in the constructor with a description.
    ''' </summary>
    Private mobjStatBuilder_GetCurrentIORecordsCore As StatisticBuilder
    ''' <summary>
    ''' Unlike the other timing builders, this one is created where it is declared, and the
    ''' constructor gives it no Description.
    ''' </summary>
    Private mobjStatBuilder_UpdateCurrentIOMultiple As New StatisticBuilder

    ''' <summary>
    ''' Sends a batch of IO values as one XML document; the return value and error handling follow
    ''' the same pattern as UpdateCurrentHealthMultiple, with codes 0064 to 0066.
    ''' </summary>
    Public Function UpdateCurrentIOMultiple(ByVal siteID As String, ByVal ioXmlToWrite As String) As Boolean Implements ICedarDB.UpdateCurrentIOMultiple
        Dim success As Boolean = True

        Dim cn As IDbConnection = Nothing

        mobjStatBuilder_UpdateCurrentIOMultiple.StartTiming(False)
        Try
            Try
                cn = GetNewReadWriteConnection(siteID)
                If cn Is Nothing Then
                    'error message already raised
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0064", "Cannot update CurrentIO records; Cannot open connection")
                    Return False
                End If

                Dim cmd As IDbCommand
                ' The procedure name ends in R2, and its XML parameter is @xNewIO rather than the
                ' @xData used for health updates.
                cmd = GetNewCommandForStoredProcedure(cn, "csp_UpdateCurrentIOMultipleR2")
                With cmd
                    .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                    .AddNewParameter("@xNewIO", DbType.Xml, ioXmlToWrite, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                End With

                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0065", "Cannot update CurrentIO records; Cannot execute stored procedure.", ex)
                    success = False 'this error isn't bad enough to abort
                Finally
                    cn.Close()
                    cn = Nothing
                End Try

            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0066", "Cannot update CurrentIO records.", ex)
                Return False 'this error should abort
            End Try

        Finally
            mobjStatBuilder_UpdateCurrentIOMultiple.StopTiming(False) 'false = not in terms of estimating net throughput
            If cn IsNot Nothing Then cn.Close()
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Uses two site IDs: the first chooses which database to connect to, and the second is the
    ''' site whose CurrentIO rows are deleted, so one site's database can hold rows for another site
    ''' ID.
    ''' </summary>
    Public Function ClearCurrentIO(ByVal siteIDForConnectionStr As String, ByVal siteIDForQuery As String) As Boolean Implements ICedarDB.ClearCurrentIO
        Dim cn As IDbConnection = Nothing

        Try
            cn = GetNewReadWriteConnection(siteIDForConnectionStr)
            If cn Is Nothing Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0067", "Cannot delete CurrentIO records; Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand
            cmd = GetNewCommandForStoredProcedure(cn, "csp_ClearCurrentIO")
            With cmd
                ' An empty siteIDForQuery becomes NULL here; how the stored procedure treats a
                ' NULL site is decided on the server.
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteIDForQuery, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' The timeout is in seconds; a bulk delete can take longer than the default
                ' command timeout, so this call gets 120 seconds.
                .CommandTimeout = 120
            End With

            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0068", "Cannot delete CurrentIO records; Cannot execute stored procedure", ex)
                Return False
            Finally
                ' The connection is not set to Nothing here, so the outer Finally closes it a
                ' second time.
                cn.Close()
            End Try

            Return True

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0069", "Cannot delete CurrentIO records.", ex)
            Return False 'this error should abort
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Bit flags that can be combined with Or; GetCurrentIORecordsCore tests each bit on its own.
    ''' </summary>
    <Flags()> _
    Public Enum GetCurrentIORecordOptions
        None = 0
        IncludeHDRChannels = &H1
        ReturnRecordIDs = &H2
    End Enum

    ''' <summary>
    ''' Starts from None (0) and adds IncludeHDRChannels (1) only when asked; passing Nothing for
    ''' the date and the ID list requests rows of any age and for every IO ID.
    ''' </summary>
    Public Function GetCurrentIORecords(ByVal siteID As String, ByVal blnIncludeHDRChannels As Boolean) As System.Collections.Generic.IList(Of RealtimeCurrentIO) Implements ICedarDB.GetCurrentIORecords
        Dim options As GetCurrentIORecordOptions

        ' With blnIncludeHDRChannels True, options becomes 1; otherwise it stays 0 and HDR
        ' channels are left out.
        If blnIncludeHDRChannels Then options = options Or GetCurrentIORecordOptions.IncludeHDRChannels
        Return GetCurrentIORecordsCore(siteID, Nothing, Nothing, options)
    End Function

    ''' <summary>
    ''' Like GetCurrentIORecords but filters by an earliest timestamp; passing Date.MinValue gives
    ''' the same request as the unfiltered overload.
    ''' </summary>
    Public Function GetCurrentIORecords2(ByVal siteID As String, ByVal blnIncludeHDRChannels As Boolean, ByVal dtmEarliestTStamp As DateTime) As System.Collections.Generic.IList(Of RealtimeCurrentIO) Implements ICedarDB.GetCurrentIORecords2
        Dim options As GetCurrentIORecordOptions

        If blnIncludeHDRChannels Then options = options Or GetCurrentIORecordOptions.IncludeHDRChannels

        Return GetCurrentIORecordsCore(siteID, dtmEarliestTStamp, Nothing, options)
    End Function

    ''' <summary>
    ''' Always sets IncludeHDRChannels; ReturnRecordIDs is added on request, so options is either 1
    ''' or 3.
    ''' </summary>
    Public Function GetCurrentIORecords3(ByVal siteID As String, ByVal dtmEarliestTStamp As DateTime, ByVal strIOIDList As String, ByVal blnReturnRecordIDs As Boolean) As System.Collections.Generic.IList(Of RealtimeCurrentIO) Implements ICedarDB.GetCurrentIORecords3
        'HDR channels always included by this call, for backward compatibility
        Dim options As GetCurrentIORecordOptions = GetCurrentIORecordOptions.IncludeHDRChannels

        ' With blnReturnRecordIDs True, options = 1 Or 2 = 3.
        If blnReturnRecordIDs Then options = options Or GetCurrentIORecordOptions.ReturnRecordIDs

        Return GetCurrentIORecordsCore(siteID, dtmEarliestTStamp, strIOIDList, options)
    End Function


    ''' <summary>
    ''' All three public overloads funnel into this method; it returns a list of IO records, a
    ''' partial or empty list when row loading failed, or Nothing when setup failed.
    ''' </summary>
    Private Function GetCurrentIORecordsCore(ByVal siteID As String, ByVal dtmEarliestTStamp As DateTime, _
            ByVal strIOIDList As String, ByVal options As GetCurrentIORecordOptions) As System.Collections.Generic.IList(Of RealtimeCurrentIO)
        Dim cn As IDbConnection = Nothing
        Dim records As System.Collections.Generic.IList(Of RealtimeCurrentIO) = Nothing

        mobjStatBuilder_GetCurrentIORecordsCore.StartTiming(False)
        Try
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0127", "Cannot load CurrentIO records; Cannot open connection")
                Return Nothing
            End If

            Dim cmd As IDbCommand = GetNewCommandForStoredProcedure(cn, "csp_GetCurrentIO2")
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' dtmEarliestTStamp is Date.MinValue when a caller passed Nothing, and this
                ' parameter uses the ReplaceMinDateWithNull option.
                .AddNewParameter("@earliestDate", DbType.DateTime, dtmEarliestTStamp, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                ' Size -1 marks an unlimited-length ANSI string, so a long list of IO IDs is not
                ' cut short; an empty list is sent as NULL.
                .AddNewParameter("@ioIDs", DbType.AnsiString, -1, strIOIDList, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' Passes the masked enum value to a Boolean parameter: 2 when ReturnRecordIDs is
                ' set and 0 when it is not. The HDR line below gives 1 or 0 in the same way.
                .AddNewParameter("@returnRecordIDs", DbType.Boolean, options And GetCurrentIORecordOptions.ReturnRecordIDs, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@includeHDRChannels", DbType.Boolean, options And GetCurrentIORecordOptions.IncludeHDRChannels, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With

            If Not LoadCurrentIORecordsIntoList(siteID, cn, cmd, records) Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0128", "Cannot load CurrentIO records.")
                'just keep going - return Empty list
            End If

            Return records

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0129", "Cannot load CurrentIO records.", ex)
            Return Nothing 'this error should abort
        Finally
            mobjStatBuilder_GetCurrentIORecordsCore.StopTiming(False) 'false = not in terms of estimating net throughput
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' List counterpart of the health loader. It creates the list when records is Nothing and
    ''' closes both the reader and the caller's connection when it finishes.
    ''' </summary>
    Private Function LoadCurrentIORecordsIntoList(ByVal siteID As String, ByVal cn As IDbConnection, _
            ByVal cmd As IDbCommand, ByRef records As System.Collections.Generic.IList(Of RealtimeCurrentIO)) As Boolean
        Dim dr As IDataReader = Nothing

        Try
            If records Is Nothing Then
                records = New List(Of RealtimeCurrentIO)
            End If

            If Not ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, dr, CommandBehavior.Default) Then
                'error message already raised
                Return False
            End If

            ' Rows are appended in the order the stored procedure returns them, and a List accepts
            ' duplicates, so no row is rejected for repeating an IO ID.
            While dr.Read()
                Dim thisObj As RealtimeCurrentIO = LoadCurrentIORecordObjectFromCurrentRecord(dr)

                If thisObj IsNot Nothing Then
                    records.Add(thisObj)
                End If
            End While

            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0130", "Cannot load CurrentIO records.", ex)
            Return False 'this error should abort
        Finally
            If dr IsNot Nothing Then dr.Close()
            ' The caller's connection is closed here, so GetCurrentIORecordsCore only closes it
            ' again in its own Finally and does not reuse it.
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function


    ''' <summary>
    ''' The site ID comes from column 1 of the row rather than from the caller, so each record keeps
    ''' the site it actually belongs to.
    ''' </summary>
    Private Function LoadCurrentIORecordObjectFromCurrentRecord(ByVal dr As IDataReader) As RealtimeCurrentIO
        ' Nullable; a NULL record ID column stays unset instead of becoming an empty Guid.
        Dim recordGuid As Guid? = dr.GetGuidSafe(0)
        Dim siteID As String = dr.GetStringSafe(1)
        Dim thisObj As New RealtimeCurrentIO(siteID)

        With thisObj
            .RecordGUID = recordGuid
            .IOID = dr.GetStringSafe(2)
            ' A NULL timestamp becomes Date.MinValue through GetValueOrDefault, so consumers
            ' should treat that value as "no timestamp".
            .TStamp = dr.GetDateTimeSafe(3).GetValueOrDefault()
            ' NValue keeps the nullable decimal as it is, so a missing numeric value stays
            ' distinguishable from zero.
            .NValue = dr.GetDecimalSafe(4)
            .XValue = dr.GetStringSafe(5)
        End With

        Return thisObj
    End Function


#End Region 'CurrentIO

#Region "Msgs"

    ''' <summary>Indicates one or more of the Message State and ResponseXValue fields should be updated, when calling method UpdateMsgState2.</summary>
    <Flags()> _
    Public Enum UpdateMsgStateFields
        ''' <summary>
        ''' A value of 0 means neither field is marked for update.
        ''' </summary>
        None = 0
        State = &H1
        ResponseXValue = &H2

        ''' <summary>
        ''' Equal to State Or ResponseXValue (1 Or 2 = 3).
        ''' </summary>
        Both = &H3
    End Enum

    ''' <summary>Updates the State field (and optionally the ResponseXValue field) of an existing Message record.</summary>
    Public Function UpdateMsgState2(ByVal record As IRealtimeMsgRecord, ByVal fieldsToUpdate As UpdateMsgStateFields) As Boolean Implements ICedarDB.UpdateMsgState2
        ' The checks below reject a missing record (0111) or a record without a GUID (0112) before
        ' any connection is opened.
        Try
            If record Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0111", "Cannot update Message record.")
                Return False
            End If
            ' RecordGUID is nullable, and the stored procedure identifies the message by this
            ' value alone.
            If Not (record.RecordGUID.HasValue) Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0112", "Cannot update Message record.")
                Return False
            End If

            With record
                ' Tests the ResponseXValue bit: with Both (3), 3 And 2 = 2, so the record's
                ' response is passed; with State (1), 1 And 2 = 0, so Nothing is passed instead.
                If (fieldsToUpdate And UpdateMsgStateFields.ResponseXValue) <> 0 Then
                    Return UpdateMsgState(.SiteID, .RecordGUID.GetValueOrDefault(), .State, .ResponseXValue, fieldsToUpdate)
                Else
                    ' Sends Nothing for the response, but fieldsToUpdate still decides which
                    ' columns the procedure writes, through the @update flags.
                    Return UpdateMsgState(.SiteID, .RecordGUID.GetValueOrDefault(), .State, Nothing, fieldsToUpdate)
                End If
            End With
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0113", "Cannot update Message record.", ex)
            Return False
        End Try
    End Function

    ''' <summary>Updates the State field (and optionally the ResponseXValue field) of an existing Message record.</summary>
    Public Function UpdateMsgState(ByVal siteID As String, ByVal recordGuid As Guid, ByVal state As String, _
        ByVal responseXValue As String, ByVal fieldsToUpdate As UpdateMsgStateFields) As Boolean
        ' Each bit in fieldsToUpdate becomes its own Boolean parameter, so the stored procedure
        ' updates the State and response columns independently.
        Dim success As Boolean = True

        Dim cn As IDbConnection = Nothing

        Try
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0114", "Cannot update Message record; Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand
            cmd = GetNewCommandForStoredProcedure(cn, "csp_UpdateMessage")
            With cmd
                .AddNewParameter("@recordID", DbType.Guid, recordGuid, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@state", DbType.AnsiString, 255, state, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@xResponse", DbType.Xml, responseXValue, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                ' For fieldsToUpdate = State (1): @updateState = True and @updateResponse = False,
                ' so the response column is left as it is even though @xResponse is also sent.
                .AddNewParameter("@updateState", DbType.Boolean, (fieldsToUpdate And UpdateMsgStateFields.State) <> 0, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@updateResponse", DbType.Boolean, (fieldsToUpdate And UpdateMsgStateFields.ResponseXValue) <> 0, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With

            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0115", "Cannot update Message record; Cannot execute stored procedure.", ex)
                success = False 'this error isn't bad enough to abort
            Finally
                cn.Close()
                cn = Nothing
            End Try

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0116", "Cannot update Message record.", ex)
            Return False 'this error should abort
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try

        Return success
    End Function


    ''' <summary> 
    ''' Updates the State field of multiple existing Message records.  
    ''' </summary>
    ''' <param name="siteID">Specifies the database from which to update messages.</param>
    ''' <param name="commaDelimitedRecordGuidList">String containing a comma-delimited list of records to update.</param>
    ''' <param name="state">New State value to assign to the specified messages.</param>
    Public Function UpdateMsgsState(ByVal siteID As String, ByVal commaDelimitedRecordGuidList As String, _
        ByVal state As String) As Boolean Implements ICedarDB.UpdateMsgsState
        ' Same connection handling as UpdateMsgState; the whole list goes in one parameter, so all
        ' the records are updated by a single stored-procedure call.
        Dim success As Boolean = True

        Dim cn As IDbConnection = Nothing

        Try
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0139", "Cannot update Message records; Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand
            cmd = GetNewCommandForStoredProcedure(cn, "csp_UpdateMessagesState")
            With cmd
                ' Size -1 allows a list of any length; for example "guidA,guidB" updates two
                ' records, and an empty string is sent as NULL.
                .AddNewParameter("@recordIDs", DbType.AnsiString, -1, commaDelimitedRecordGuidList, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@state", DbType.AnsiString, 255, state, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
            End With

            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0140", "Cannot update Message records; Cannot execute stored procedure.", ex)
                success = False 'this error isn't bad enough to abort
            Finally
                cn.Close()
                cn = Nothing
            End Try

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0141", "Cannot update Message records.", ex)
            Return False 'this error should abort
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try

        Return success
    End Function

    'Writes Message to database.
    '8/28/09, Task-052: RecordSource= TxLayer
    Public Function CreateMsgRecord(ByRef recordGuid As String, ByVal siteID As String, ByVal msgClass As String, _
            ByVal msgXValue As String, ByVal source As String, ByVal destination As String, _
            ByVal recordSource As String) As Boolean Implements ICedarDB.CreateMsgRecord
        ' Returns True straight from inside the inner Try on success; every failure path ends in a
        ' False return.
        Dim success As Boolean = True

        Dim cn As IDbConnection = Nothing

        Try
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0159", "Cannot insert Message records Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand
            cmd = GetNewCommandForStoredProcedure(cn, "csp_InsertMessage")
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@msgClass", DbType.AnsiString, 50, msgClass, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@msgXValue", DbType.Xml, msgXValue, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@source", DbType.AnsiString, 50, source, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@destination", DbType.AnsiString, 50, destination, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' State is always passed as Nothing, so every message this method inserts starts
                ' with no state.
                .AddNewParameter("@state", DbType.AnsiString, 255, Nothing, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@recordSource", DbType.AnsiString, 255, recordSource, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
            End With

            Try
                ' ExecuteScalar returns the first column of the first row, which the procedure
                ' uses to report the new record's ID.
                Dim objResult As Object = cmd.ExecuteScalar()

                ' When the procedure returns no row or a NULL, recordGuid keeps whatever value the
                ' caller passed in, yet the method still reports success.
                If objResult IsNot Nothing AndAlso Not IsDBNull(objResult) Then
                    recordGuid = objResult.ToString
                End If
                ' The inner Finally still runs before this return, closing the connection and
                ' setting cn to Nothing.
                Return True

            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0160", "Cannot insert Message record; Cannot execute stored procedure.", ex)
                success = False 'this error isn't bad enough to abort
            Finally
                cn.Close()
                cn = Nothing
            End Try

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0161", "Cannot insert Message record.", ex)
            Return False 'this error should abort
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try

        ' Reached only after an execution failure; the success flag cleared above is not used
        ' here.
        Return False
    End Function

    ''' <summary>
    ''' Unlike the other write methods, a missing record is not reported as an error; only
    ''' exceptions make this return False.
    ''' </summary>
    Public Function DeleteMsgRecord(ByVal siteID As String, ByVal recordGuid As Guid) As Boolean Implements ICedarDB.DeleteMsgRecord
        Dim success As Boolean = True
        Dim cn As IDbConnection = Nothing

        Try
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0117", "Cannot delete Message record; Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand
            cmd = GetNewCommandForStoredProcedure(cn, "csp_DeleteMessage")

            ' The GUID is passed as a typed Guid, so the caller has to convert any string ID
            ' before calling.
            cmd.AddNewParameter("@recordID", DbType.Guid, recordGuid, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)

            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0118", "Cannot delete Message record; Cannot execute stored procedure.", ex)
                success = False
            Finally
                cn.Close()
                cn = Nothing
            End Try

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0119", "Cannot delete Message record.", ex)
            Return False 'this error should abort
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try

        Return success
    End Function

    'Reads one specific Message from database.
    '9/11/09: If record has been deleted, return nothing
    Public Function GetMessageRecord(ByVal siteID As String, ByVal recordGuid As String) As IRealtimeMsgRecord Implements ICedarDB.GetMessageRecord
        ' Returns the first matching message, or Nothing when the record no longer exists, could
        ' not be loaded or the connection failed.
        Dim cn As IDbConnection = Nothing
        Dim records As IList(Of IRealtimeMsgRecord) = Nothing

        Try
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0162", "Cannot load Message record; Cannot open connection")
                Return Nothing
            End If

            Dim cmd As IDbCommand = GetNewCommandForStoredProcedure(cn, "csp_GetMessageR3")

            ' The string ID is converted with Nothing as the second argument before it is sent;
            ' what an unparseable ID turns into depends on ConvertStringToGuid.
            cmd.AddNewParameter("@recordID", DbType.Guid, ConvertStringToGuid(recordGuid, Nothing), ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)

            ' Passing Nothing as the expected class skips class validation, so the row is mapped
            ' as a plain RealtimeMsgRecord.
            If Not LoadMessageRecordsIntoList(siteID, cn, cmd, Nothing, records) Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0163", "Cannot load Message record.")
                'just keep going - return nothing
            End If

            'Return first record, if one is found
            If records IsNot Nothing AndAlso records.Count <> 0 Then
                ' Any rows after the first are ignored.
                Return records(0)
            Else
                'Couldn't find the record
                Return Nothing
            End If

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0164", "Cannot load Message records.", ex)
            Return Nothing 'this error should abort
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    'get all new messages with given class.
    ' Does not set any message state.
    ' In R1, does same thing as call to csp_GetNewMessagesAndSetState (with Nothing newState.)
    '8/28/09, Task-052: Optional Source, Destination params
    '2/29/12: Was using a MaxRecords value of 1000 previously
    Private Function GetNewMessageRecordsCore(ByVal siteID As String, ByVal msgClass As String, _
        Optional ByVal expectedMsgClass As String = Nothing, _
        Optional ByVal newState As String = Nothing, _
        Optional ByVal source As String = Nothing, _
        Optional ByVal destination As String = Nothing, _
        Optional ByVal maxRecordsToReturn As Integer = Nothing _
        ) As System.Collections.Generic.IList(Of IRealtimeMsgRecord)
        ' maxRecordsToReturn defaults to 0 (Nothing for an Integer) and is sent as @topCount. The
        ' mapped records are checked against expectedMsgClass, separately from the msgClass filter
        ' sent to the procedure.
        Dim cn As IDbConnection = Nothing
        Dim records As System.Collections.Generic.IList(Of IRealtimeMsgRecord) = Nothing

        mobjStatBuilder_GetNewMessageRecords.StartTiming(False) 'false = not in terms of estimating net throughput
        Try
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0120", "Cannot load Message records; Cannot open connection")
                Return Nothing
            End If

            ' The procedure returns new messages and, when newState is supplied, also sets their
            ' state in the same call.
            Dim cmd As IDbCommand = GetNewCommandForStoredProcedure(cn, "csp_GetNewMessagesAndSetStateR4")

            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@msgClass", DbType.AnsiString, 50, msgClass, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@newState", DbType.AnsiString, 255, newState, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@source", DbType.AnsiString, 50, source, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@destination", DbType.AnsiString, 50, destination, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' GetNewMessageRecords never passes this argument, so @topCount is always 0 from
                ' that path.
                .AddNewParameter("@topCount", DbType.Int32, maxRecordsToReturn, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With

            If Not LoadMessageRecordsIntoList(siteID, cn, cmd, expectedMsgClass, records) Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0121", "Cannot load Message records.")
                'just keep going - return Empty list
            End If

            Return records

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0122", "Cannot load Message records.", ex)
            Return Nothing 'this error should abort
        Finally
            mobjStatBuilder_GetNewMessageRecords.StopTiming(False) 'false = not in terms of estimating net throughput
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function


    '8/28/09, Task-052: Optional Source, Destination params
    Public Function GetNewMessageRecords(ByVal siteID As String, ByVal msgClass As String, _
        Optional ByVal expectedMsgClass As String = Nothing, _
        Optional ByVal newState As String = Nothing, _
        Optional ByVal source As String = Nothing, _
        Optional ByVal destination As String = Nothing _
        ) As System.Collections.Generic.IList(Of IRealtimeMsgRecord) Implements ICedarDB.GetNewMessageRecords
        ' Fills in every optional argument except the record cap, so callers of this method cannot
        ' limit how many records come back.
        Return GetNewMessageRecordsCore(siteID, msgClass, expectedMsgClass, newState, source, destination)
    End Function

    ''' <summary>
    ''' Shared by GetMessageRecord and GetNewMessageRecordsCore. Rows whose class fails the
    ''' expectedMsgClass check come back as Nothing and are left out rather than stopping the load.
    ''' </summary>
    Private Function LoadMessageRecordsIntoList(ByVal siteID As String, ByVal cn As IDbConnection, _
            ByVal cmd As IDbCommand, ByVal expectedMsgClass As String, ByRef records As System.Collections.Generic.IList(Of IRealtimeMsgRecord)) As Boolean
        Dim dr As IDataReader = Nothing

        Try
            If records Is Nothing Then
                records = New List(Of IRealtimeMsgRecord)
            End If

            If Not ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, dr, CommandBehavior.Default) Then
                'error message already raised
                Return False
            End If

            While dr.Read()
                Dim thisObj As IRealtimeMsgRecord = LoadMessageRecordObjectFromCurrentRecord(dr, expectedMsgClass)

                If thisObj IsNot Nothing Then
                    records.Add(thisObj)
                End If
            End While

            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0123", "Cannot load Message records.", ex)
            Return False 'this error should abort
        Finally
            If dr IsNot Nothing Then dr.Close()
            ' Closes the caller's connection, matching the other loaders.
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads the ID, site and class first and validates the class, so no record object is built for
    ''' a row that will be rejected.
    ''' </summary>
    Private Function LoadMessageRecordObjectFromCurrentRecord(ByVal dr As IDataReader, ByVal expectedMsgClass As String) As IRealtimeMsgRecord
        Dim recordGuid As Guid? = dr.GetGuidSafe(0)
        Dim siteID As String = dr.GetStringSafe(1)
        Dim msgClass As String = dr.GetStringSafe(2)

        Dim thisObj As IRealtimeMsgRecord 'do not create yet; Must validate msgClass first

        ' When a non-empty expected class is given, each row's class is checked against it;
        ' otherwise any class is accepted.
        If Not String.IsNullOrEmpty(expectedMsgClass) Then
            'expectedMsgClass may be a single message class, for example "ScheduleSummary",
            'or a pipe-delimited list of message classes, for example "ScheduleSummary|ScheduleRemove".
            If Not IsExpectedMsgClass(expectedMsgClass, msgClass) Then
                'error
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0124", String.Format("Cannot load Message record; message type '{0}' is not an expected value ('{1}').", msgClass, expectedMsgClass), New String() {"GUID=" & recordGuid.ToString})
                ' The mismatch is reported together with the record's GUID, and only this row is
                ' dropped; the caller keeps reading the rows that follow.
                Return Nothing 'skip this record - wrong type
            End If

            'Message class is probably OK; create new instance of object
            thisObj = GetNewInstanceOfSpecificMessageRecord(msgClass, siteID, recordGuid)
        Else
            ' The path with no expected class, used by GetMessageRecord, and for calls to
            ' GetNewMessageRecords that leave expectedMsgClass out.
            thisObj = New RealtimeMsgRecord(siteID, recordGuid, msgClass)
        End If

        If thisObj IsNot Nothing Then
            With thisObj
                .MsgXValue = dr.GetStringSafe(3)
                .Source = dr.GetStringSafe(4)
                .Destination = dr.GetStringSafe(5)
                .State = dr.GetStringSafe(6)
                .ResponseXValue = dr.GetStringSafe(7)

                ' Picks the column layout from the column count. An 11-column result has
                ' ResponseValue at 8, RecordSource at 9 and creation time at 10; a 10-column
                ' result has no ResponseValue, so RecordSource and creation time move to columns 8
                ' and 9.
                If dr.FieldCount >= 11 Then
                    .ResponseValue = dr.GetStringSafe(8)
                    .RecordSource = dr.GetStringSafe(9) 'Task-052, 8/28/09
                    .RecordCreationTime = dr.GetDateTimeSafe(10).GetValueOrDefault() 'Task-052, 8/28/09
                Else
                    'not present in R1
                    .ResponseValue = Nothing
                    ' The same two fields as in the 11-column branch, shifted down one column.
                    .RecordSource = dr.GetStringSafe(8) 'Task-052, 8/28/09
                    .RecordCreationTime = dr.GetDateTimeSafe(9).GetValueOrDefault() 'Task-052, 8/28/09
                End If
            End With
        End If

        Return thisObj
    End Function


    ''' <summary>True when msgClass equals, ignoring case, one entry of the pipe-delimited expectedMsgClass.</summary>
    Private Function IsExpectedMsgClass(ByVal expectedMsgClass As String, ByVal msgClass As String) As Boolean
        ' A row with no class never matches, even if the expected list has an empty entry such as
        ' the middle one in "A||B".
        If String.IsNullOrEmpty(msgClass) Then Return False
        ' Splitting "ScheduleSummary| ScheduleRemove" gives two entries; the second keeps its
        ' leading space until the Trim on the next line.
        For Each expected As String In expectedMsgClass.Split("|"c)
            ' The comparison ignores case, so "scheduleremove" matches the entry " ScheduleRemove"
            ' once it is trimmed.
            If String.Compare(expected.Trim(), msgClass, True) = 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>Creates a (strongly typed) new MsgRecord object, based on the given MsgClass.</summary>
    Private Function GetNewInstanceOfSpecificMessageRecord(ByVal msgClass As String, ByVal siteID As String, ByVal recordGuid As Guid?) As IRealtimeMsgRecord
        '10/2/09: no longer used for data entity class (msgClass not equal to audit name)

        Select Case UCase(msgClass)

            ' UCase makes the match ignore case; both branches currently build a
            ' RealtimeMsgRecord, so a class-specific record type would go in a new Case.
            Case "C6IOCOMMAND"
                Return New RealtimeMsgRecord(siteID, recordGuid, msgClass)
            Case Else
                Return New RealtimeMsgRecord(siteID, recordGuid, msgClass)
        End Select
    End Function

    ''' <summary>
    ''' Times GetNewMessageRecordsCore, so every call to GetNewMessageRecords is measured.
    ''' </summary>
    Private mobjStatBuilder_GetNewMessageRecords As StatisticBuilder

    ''' <summary>
    ''' The constructor creates this builder; GetNewSyncLogRecords below does not start or stop it.
    ''' </summary>
    Private mobjStatBuilder_GetNewSyncLogRecords As StatisticBuilder

#End Region  'Msgs

#Region "SyncLog"

    ''' <summary>
    ''' Calls csp_GetSyncLogEntries with no parameters beyond the connection's site, and returns a
    ''' list, a partial or empty list after a load failure, or Nothing when setup failed.
    ''' </summary>
    Public Function GetNewSyncLogRecords(ByVal siteId As String) As System.Collections.Generic.IList(Of RealtimeSyncLogRecord) Implements ICedarDB.GetNewSyncLogRecords
        Dim cn As IDbConnection = Nothing
        Dim records As System.Collections.Generic.IList(Of RealtimeSyncLogRecord) = Nothing

        Try
            cn = GetNewReadWriteConnection(siteId)
            If cn Is Nothing Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0170", "Cannot load SyncLog records; Cannot open connection")
                Return Nothing
            End If

            ' The command gets no parameters, so the rows returned are decided entirely by the
            ' stored procedure.
            Dim cmd As IDbCommand = GetNewCommandForStoredProcedure(cn, "csp_GetSyncLogEntries")

            ' Like the other loaders, this one closes the connection it is given.
            If Not LoadSyncLogRecordsIntoList(siteId, cn, cmd, records) Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0171", "Cannot load SyncLog records.")
                'just keep going - return Empty list
            End If

            Return records

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0172", "Cannot load SyncLog records.", ex)
            Return Nothing 'this error should abort
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    Private Function LoadSyncLogRecordsIntoList(ByVal siteID As String, ByVal cn As IDbConnection, ByVal cmd As IDbCommand, ByRef records As System.Collections.Generic.IList(Of RealtimeSyncLogRecord)) As Boolean
        Dim dr As IDataReader = Nothing

        Try
            If records Is Nothing Then
                records = New List(Of RealtimeSyncLogRecord)
            End If

            If Not ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, dr, CommandBehavior.Default) Then
                'error message already raised
                Return False
            End If

            While dr.Read()
                Dim thisObj As RealtimeSyncLogRecord = LoadSyncLogRecordObjectFromCurrentRecord(dr)

                If thisObj IsNot Nothing Then
                    records.Add(thisObj)
                End If
            End While

            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0173", "Cannot load SyncLog records.", ex)
            Return False 'this error should abort
        Finally
            If dr IsNot Nothing Then dr.Close()
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Column 0 is skipped; columns 1 to 8 are read as strings, timestamps included, so any parsing
    ''' of dates is left to RealtimeSyncLogRecord or its callers.
    ''' </summary>
    Private Function LoadSyncLogRecordObjectFromCurrentRecord(ByVal dr As IDataReader) As RealtimeSyncLogRecord
        Dim tstampGMT As String = dr.GetStringSafe(1)
        Dim tstamp As String = dr.GetStringSafe(2)
        Dim cdtGMT As String = dr.GetStringSafe(3)
        Dim cdt As String = dr.GetStringSafe(4)
        Dim syncStreams As String = dr.GetStringSafe(5)
        Dim scheduleMsgStatus As String = dr.GetStringSafe(6)
        Dim ioMsgStatus As String = dr.GetStringSafe(7)
        Dim offsetScheduleDate As String = dr.GetStringSafe(8)

        Dim thisObj As New RealtimeSyncLogRecord(tstampGMT, tstamp, cdtGMT, cdt, syncStreams, scheduleMsgStatus, ioMsgStatus, offsetScheduleDate)

        Return thisObj
    End Function

#End Region 'SyncLog

#Region "Purge old messages"

    ''' <summary>Deletes old messages from realtimeDB (or alarmsDB)</summary>
    ''' <param name="msgClass">The name of the message class to delete.</param>
    ''' <param name="earliestDateToKeep">Specifies the earliest date which should be kept.</param>
    ''' <param name="deleteRecordsWithNullState">Specifies whether to delete records with null state. (This should normally be true in AlarmsDB 
    ''' and false in RealtimeDB table C6Msg.)</param>
    ''' <param name="countOfRecordsDeleted"></param>
    Function DeleteOldMessageRecords(ByVal siteID As String, ByVal msgClass As String, _
            ByVal earliestDateToKeep As DateTime, Optional ByVal deleteRecordsWithNullState As Boolean = False, Optional ByRef countOfRecordsDeleted As Integer = Nothing) As Boolean Implements ICedarDB.DeleteOldMessageRecords
        ' The count of deleted rows comes back as the first column of the procedure's first result
        ' row and is written to the ByRef countOfRecordsDeleted only when that row exists.
        Dim success As Boolean = True

        Dim cn As IDbConnection = Nothing
        Dim dr As IDataReader = Nothing

        Try
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                'error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0137", "Cannot delete old Message records; Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand
            ' The deleteRecordsWithNullState flag is passed to the procedure as a separate Boolean
            ' parameter.
            cmd = GetNewCommandForStoredProcedure(cn, "csp_DeleteOldMessagesR3")
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@msgClass", DbType.AnsiString, 50, msgClass, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@earliestDateToKeep", DbType.DateTime, earliestDateToKeep, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@deleteRecordsWithNullState", DbType.Boolean, deleteRecordsWithNullState, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                ' Purges can touch many rows, so the command gets 120 seconds instead of the
                ' default timeout.
                .CommandTimeout = 120
            End With

            ' This overload takes the connection but no connection string, unlike the list
            ' loaders; a False result leaves dr unset and is returned as it is.
            success = ExecuteCommandAndReturnDataReader(cmd, cn, dr, CommandBehavior.Default)

            If success Then
                ' The procedure is expected to return one row holding the count; without that row
                ' the method returns False without raising a message of its own.
                If dr.Read() Then
                    ' A NULL count is stored as 0.
                    countOfRecordsDeleted = dr.GetInt32Safe(0).GetValueOrDefault()
                    Return True
                End If

                ' A successful call that returns no count row is treated as a failure.
                Return False 'Error -- most likely a failure to read records before deleting
            End If

            Return success

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0138", "Cannot delete old Message records.", ex)
            Return False 'this error should abort
        Finally
            If dr IsNot Nothing Then dr.Close()
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

#End Region 'Purge old messages

#Region "DB backup"

    'Reads the DB backup status, according to database records.
    Function GetDBBackupStatus(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As DbBackupStatusSingle Implements ICedarDB.GetDBBackupStatus
        ' Always returns a DbBackupStatusSingle object, never Nothing; failures are recorded in it
        ' as a backup state instead of being signalled by the return value.
        Dim success As Boolean = True

        Dim cn As IDbConnection = Nothing
        Dim dr As IDataReader = Nothing
        ' Created up front so that every exit path, including the Catch, has an object to mark
        ' with an error state and return.
        Dim objBackupStatus As New DbBackupStatusSingle

        Try
            cn = GetNewReadWriteConnection(siteID, overrideConnectTimeout)
            If cn Is Nothing Then
                'Error message already raised
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", "Cannot get database backup status; Cannot open connection")
                ' A connection failure gets its own state, ErrorConnectingToDB, so callers can
                ' tell an unreachable server apart from a failing stored procedure.
                objBackupStatus.SetBackupState(DbBackupStateEnum.ErrorConnectingToDB, Nothing)
                Return objBackupStatus
            End If

            Dim cmd As IDbCommand = GetNewCommandForStoredProcedure(cn, "csp_GetDBBackupStatus")

            ' Takes the connection but no connection string, the same as DeleteOldMessageRecords.
            success = ExecuteCommandAndReturnDataReader(cmd, cn, dr, CommandBehavior.Default)
            If success = False Then
                'Error message already raised
                objBackupStatus.SetBackupState(DbBackupStateEnum.ErrorCallingStoredProc, Nothing)
                Return objBackupStatus
            End If

            'Load status from read record into the return object
            objBackupStatus.LoadObjectFromCurrentRecord(dr)
            ' The reader is read by LoadObjectFromCurrentRecord before the Finally below closes it
            ' and the connection.
            Return objBackupStatus

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", "Cannot get database backup status", ex)
            ' Any other exception becomes ErrorOther, which leaves three distinct error states for
            ' a caller to check.
            objBackupStatus.SetBackupState(DbBackupStateEnum.ErrorOther, Nothing)
            Return objBackupStatus
        Finally
            If dr IsNot Nothing Then dr.Close()
            If cn IsNot Nothing Then cn.Close()
        End Try

    End Function

#End Region 'DB backup

#Region "Constructor"

    ''' <summary>
    ''' Friend, so only code in the same assembly, such as DBILMain, can create this class. The
    ''' parent must be set before any other member is used, because every connection string comes
    ''' from it.
    ''' </summary>
    Friend Sub New(ByVal parent As DBILMain)
        mParent = parent

        ' Each description joins a message code, the database label and the operation name, so
        ' timing statistics can be traced back to this class.
        mobjStatBuilder_UpdateCurrentHealthMultiple = New StatisticBuilder
        mobjStatBuilder_UpdateCurrentHealthMultiple.Description = "C6DBIL-0150:RealtimeDB:UpdateCurrentHealthMultiple"
        mobjStatBuilder_GetCurrentHealthBasicCore = New StatisticBuilder
        mobjStatBuilder_GetCurrentHealthBasicCore.Description = "C6DBIL-0154:RealtimeDB:GetCurrentHealthBasic"
        mobjStatBuilder_GetCurrentIORecordsCore = New StatisticBuilder
        mobjStatBuilder_GetCurrentIORecordsCore.Description = "C6DBIL-0125:RealtimeDB:GetCurrentIORecordsCore"
        mobjStatBuilder_GetNewMessageRecords = New StatisticBuilder
        mobjStatBuilder_GetNewMessageRecords.Description = "C6DBIL-0126:RealtimeDB:GetNewMessageRecords"
        mobjStatBuilder_GetNewSyncLogRecords = New StatisticBuilder
        mobjStatBuilder_GetNewSyncLogRecords.Description = "C6DBIL-0170:RealtimeDB:GetNewMessageRecords"

    End Sub
#End Region 'Constructor

#Region "IDisposable Support"
    ''' <summary>
    ''' Records that Dispose has already run, so a repeated call does no further work.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The class holds no connections between calls, since every method closes its own, so
        ' there is nothing to release here beyond setting the flag.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector that this object needs no finalizer run, because disposal
        ' has already happened.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
