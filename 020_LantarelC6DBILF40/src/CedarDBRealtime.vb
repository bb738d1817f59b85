Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient

Imports Lantarel.C6.Messages

''' <summary>
''' Data access for the realtime database. Each public method opens its own connection, runs one
''' stored procedure, and closes the connection before returning, so no connection outlives a call.
''' Failures are logged through MessageRaising and reported as False, Nothing or an error state
''' instead of being thrown. The async sync methods are the exception: they report through
''' AsyncCallResult.
''' </summary>
Public Class CedarDBRealtime
    Implements ICedarDB, IDisposable


#Region " Member variables "

    ''' -------------------------------------------------------------------------
    ''' <summary>Parent object</summary>
    ''' -------------------------------------------------------------------------
    Protected mParent As DBILMain

#End Region

#Region " Constructor and cleanup "

    '''--------------------------------------------------------------------------
    ''' <summary>   Constructor.</summary>
    ''' <remarks>   
    ''' Do not use <c>New</c> directly. Use <c>C6DBData.NewRealtimeDB</c> 
    ''' instead, so that multiple threads don't open multiple connection pools.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Friend Sub New(ByVal parent As DBILMain)
        ' The statistic builders must exist before any timed method runs, because StartTiming is
        ' called on them without a null check. The UpdateCurrentIOMultiple builder is created by
        ' its field initializer instead.
        mParent = parent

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

#End Region

#Region " Properties "

    '''--------------------------------------------------------------------------
    ''' <summary>
    ''' Short description of this database. Used in error messages.
    ''' </summary>
    '''--------------------------------------------------------------------------
    Public ReadOnly Property DBDescription() As String Implements ICedarDB.DBDescription
        <Diagnostics.DebuggerStepThrough()> _
        Get
            Return "RealtimeDB"
        End Get
    End Property

    '''--------------------------------------------------------------------------
    ''' <summary>Get connection string</summary>
    ''' <param name="siteID">Site ID to connect to</param>
    ''' <remarks></remarks>
    '''--------------------------------------------------------------------------
    Public Function GetConnectionString(ByVal siteID As String) As String _
            Implements ICedarDB.GetConnectionString
        Return mParent.GetConnectionString_RealtimeDB(siteID)
    End Function

    Public Function GetConnectionString(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As String _
            Implements ICedarDB.GetConnectionString
        Return mParent.GetConnectionString_RealtimeDB(siteID, overrideConnectTimeout)
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Get a read-only connection to the database.</summary>
    ''' <param name="siteID">Site ID used to connect</param>
    ''' <returns>Connection</returns>
    ''' <remarks>Return type is IDbConnection (rather than the specific 
    ''' class type), for special cases where the connection object needs to
    ''' passed between components operating at different abstraction layers.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Public Function GetNewReadOnlyConnection(ByVal siteID As String) As IDbConnection _
            Implements ICedarDB.GetNewReadOnlyConnection
        ' Returned as IDbConnection, so callers depend only on the interface and not on the
        ' SqlClient type.
        Return ZZDatabaseMethods.GetNewConnection(Me.GetConnectionString(siteID), False)
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Get a read-write connection to the database.</summary>
    ''' <param name="siteID">Site ID used to connect</param>
    ''' <returns>Connection</returns>
    ''' <remarks>Return type is IDbConnection (rather than the specific 
    ''' class type), for special cases where the connection object needs to
    ''' passed between components operating at different abstraction layers.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Public Function GetNewReadWriteConnection(ByVal siteID As String) As IDbConnection _
            Implements ICedarDB.GetNewReadWriteConnection
        Return ZZDatabaseMethods.GetNewConnection(Me.GetConnectionString(siteID), True)
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Get a read-write connection to the database.</summary>
    ''' <param name="siteID">Site ID used to connect</param>
    ''' <param name="overrideConnectTimeout">specify a different connection timeout, so that realtime updates (which happen every 15 seconds) and deletes don't cause
    ''' pileups where the db is locked but the connection stays open in the .net layer, causing many concurrent connections to the db.</param>
    ''' <returns>Connection</returns>
    ''' <remarks>Return type is IDbConnection (rather than the specific 
    ''' class type), for special cases where the connection object needs to
    ''' passed between components operating at different abstraction layers.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Public Function GetNewReadWriteConnection(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        ' Passes the timeout override into the connection string, so it limits the connect attempt
        ' rather than the command's run time.
        Return ZZDatabaseMethods.GetNewConnection(Me.GetConnectionString(siteID, overrideConnectTimeout), True)
    End Function

    Public ReadOnly Property Parent() As DBILMain
        <Diagnostics.DebuggerStepThrough()> Get
            Return mParent
        End Get
    End Property

#End Region

#Region " Current Health Methods "

    '''--------------------------------------------------------------------------
    ''' <summary>Update multiple Current Health records</summary>
    ''' <param name="siteID">Site to update</param>
    ''' <param name="xmlToWrite">XML to turn into Current Health records</param>
    ''' <returns>Success</returns>
    ''' <remarks>
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Private mobjStatBuilder_UpdateCurrentHealthMultiple As StatisticBuilder

    ''' <summary>
    ''' Sends the whole set of health values as one XML document in a single stored-procedure call.
    ''' Returns False if the connection cannot be opened, the command cannot be built, or execution
    ''' fails. Every failure is logged with its own message code.
    ''' </summary>
    Public Function UpdateCurrentHealthMultiple(ByVal siteID As String, ByVal xmlToWrite As String) As Boolean

        Dim blnSuccess As Boolean = True
        Dim cn As IDbConnection = Nothing

        mobjStatBuilder_UpdateCurrentHealthMultiple.StartTiming(False)
        Try
            Try
                ' Open connection
                cn = Me.GetNewReadWriteConnection(siteID)
                If cn Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0151", "Cannot update CurrentHealth records; Cannot open connection")
                    Return False
                End If

                Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_UpdateCurrentHealthMultiple")
                With cmd
                    .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                    .AddNewParameter("@xData", DbType.Xml, xmlToWrite, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                End With

                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0152", "Cannot update CurrentHealth records; Cannot execute stored procedure.", ex)
                    blnSuccess = False
                Finally
                    ' The connection is closed and cleared here so the outer Finally does not
                    ' close it again. The outer Finally still covers failures that happen after
                    ' the connection opens but before this inner Try, such as while building the
                    ' command.
                    cn.Close()
                    ' Setting this to Nothing is what tells the outer Finally that the connection
                    ' has already been closed.
                    cn = Nothing
                End Try
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0153", "Cannot update CurrentHealth records.", ex)
                Return False
            End Try

        Finally
            ' Time statistic
            mobjStatBuilder_UpdateCurrentHealthMultiple.StopTiming(False)

            ' Close connection if necessary
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

        ' Success
        Return blnSuccess

    End Function

    '''----------------------------------------------------------------------------
    ''' <summary>Get records from CurrentHealth table</summary>
    ''' <param name="siteID">Site to get</param>
    ''' <returns>List of records, or null if DB or application error</returns>
    ''' <remarks>
    ''' No lastAccessedClock parameter is needed, as CurrentHealth messages are
    ''' assumed to be small.  (Full records are ~ 200 bytes.)
    ''' </remarks>
    '''----------------------------------------------------------------------------
    Public Function GetCurrentHealthRecords(ByVal siteID As String) As IDictionary(Of String, RealtimeCurrentHealthBasic)


        ' Nothing for a DateTime is DateTime.MinValue.
        Dim dtmDummy As DateTime = Nothing
        ' The server clock is not needed here, so it is written into a local that is then
        ' discarded. 0 is passed as the connect-timeout override.
        Return GetCurrentHealthRecordsCore(siteID, dtmDummy, 0)
    End Function

    Public Function GetCurrentHealthRecords(ByVal siteID As String, ByRef serverClock As Date, ByVal overrideConnectTimeout As Integer) As System.Collections.Generic.IDictionary(Of String, RealtimeCurrentHealthBasic)
        Return GetCurrentHealthRecordsCore(siteID, serverClock, overrideConnectTimeout)
    End Function

    Private mobjStatBuilder_GetCurrentHealthBasicCore As StatisticBuilder

    ''' <summary>
    ''' Shared body of both GetCurrentHealthRecords overloads. Returns a dictionary keyed by
    ''' ItemName. It returns Nothing only if the connection cannot be opened or this method itself
    ''' throws.
    ''' </summary>
    Private Function GetCurrentHealthRecordsCore(ByVal siteID As String, <System.Runtime.InteropServices.Out()> ByRef serverClock As Date, ByVal overrideConnectTimeout As Integer) As IDictionary(Of String, RealtimeCurrentHealthBasic)

        ' Local variables
        Dim cn As IDbConnection = Nothing
        Dim records As IDictionary(Of String, RealtimeCurrentHealthBasic) = Nothing
        ' Set first so that every early return leaves the out parameter at a defined value.
        serverClock = DateTime.MinValue

        ' Execute command and build record list
        mobjStatBuilder_GetCurrentHealthBasicCore.StartTiming(False)
        Try
            ' Uses the overload that takes overrideConnectTimeout, so callers polling on a short
            ' cycle can cap how long the connect attempt waits.
            cn = Me.GetNewReadWriteConnection(siteID, overrideConnectTimeout)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0155", "Cannot load CurrentHealth records; Cannot open connection")
                Return Nothing
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_GetCurrentHealth_Basic")
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@clock", DbType.DateTime, DateTime.MinValue, ParameterDirection.Output, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With

            ' The cast assumes the SqlClient provider. Any other IDbCommand parameter type throws
            ' InvalidCastException, which the outer Catch turns into a Nothing result.
            Dim pClockOut As SqlParameter = DirectCast(cmd.Parameters("@clock"), SqlParameter)

            ' The load closes both the reader and cn. The Close in this method's Finally is then a
            ' second call, which ADO.NET connections allow.
            If Not LoadCurrentHealthRecordsIntoList(siteID, cn, cmd, records) Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0156", "Cannot load CurrentHealth records.")
            End If

            Try
                ' Output parameters of a stored procedure are only filled once its data reader is
                ' closed. The load call above closes both the reader and the connection in its
                ' Finally block, so the clock must be read after it returns, not before.
                serverClock = CDate(pClockOut.Value)
            Catch ex As Exception
                ' A NULL or missing @clock makes CDate throw. That case is logged, and serverClock
                ' goes back to DateTime.MinValue while the records are still returned.
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0165", "Cannot get server clock from csp_GetCurrentHealth_Basic stored proc", ex)
                serverClock = DateTime.MinValue
            End Try

            Return records
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0157", "Cannot load CurrentHealth records.", ex.Message)
            Return Nothing
        Finally
            mobjStatBuilder_GetCurrentHealthBasicCore.StopTiming(False)
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Load records into List(Of)</summary>
    ''' <param name="siteID">Site being accessed (used to create connections)</param>
    ''' <param name="cn">Connection to use</param>
    ''' <param name="cmd">Command object to load from</param>
    ''' <param name="records">List; will be created if null</param>
    ''' <returns>True==success; False==DB or application error</returns>
    ''' <remarks>This method is used to allow child classes to use the core
    ''' logic in this layer, without this class needing to know the specific
    ''' child class.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Private Function LoadCurrentHealthRecordsIntoList(ByVal siteID As String, ByVal cn As IDbConnection, ByVal cmd As IDbCommand, ByRef records As IDictionary(Of String, RealtimeCurrentHealthBasic)) As Boolean

        ' Local variables
        Dim dr As IDataReader = Nothing
        Dim blnSuccess As Boolean

        Try
            ' Create output list if necessary
            If records Is Nothing Then
                ' The list is created before the command runs, so even a failed execution leaves
                ' records as an empty collection rather than Nothing.
                records = New Dictionary(Of String, RealtimeCurrentHealthBasic)
            End If

            ' Execute command
            blnSuccess = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, dr, CommandBehavior.Default)
            If blnSuccess = False Then
                Return False
            End If

            ' Read each record and add to list
            Do While dr.Read()
                Dim record As RealtimeCurrentHealthBasic = LoadCurrentHealthRecordObjectFromCurrentRecord(siteID, dr)
                ' The dictionary is keyed by ItemName, so a duplicate name in the result set makes
                ' Add throw. The Catch below then logs the failure and returns False, leaving the
                ' rows read before the duplicate in the dictionary.
                If record IsNot Nothing Then records.Add(record.ItemName, record)
            Loop

            ' Success
            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0158", "Cannot load CurrentHealth records.", ex)
            Return False
        Finally
            If dr IsNot Nothing Then dr.Close()
            ' This helper closes the caller's connection as well as the reader. The connection
            ' cannot be reused once this returns.
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Load a record from a data reader</summary>
    ''' <param name="siteID">Site being accessed</param>
    ''' <param name="dr">DataReader positioned to the record which needs to be 
    ''' loaded)</param>
    ''' <returns>Record with values loaded.</returns>
    ''' <remarks>This method is used to allow child classes to use the core
    ''' logic in this layer, without this class needing to know the specific
    ''' child class.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Private Function LoadCurrentHealthRecordObjectFromCurrentRecord(ByVal siteID As String, ByVal dr As IDataReader) As RealtimeCurrentHealthBasic


        Dim record As New RealtimeCurrentHealthBasic(siteID)
        With record
            .ItemName = dr.GetStringSafe(0)
            ' A NULL flag reads as False through GetValueOrDefault.
            .IsOk = dr.GetBooleanSafe(1).GetValueOrDefault()
            .ItemValue = dr.GetStringSafe(2)
            .IsExpired = dr.GetBooleanSafe(3).GetValueOrDefault()
            .AffectsSiteHealth = dr.GetBooleanSafe(4).GetValueOrDefault()
        End With

        Return record
    End Function

#End Region

#Region " Current IO Methods "

    '''--------------------------------------------------------------------------
    '''<Summary>Update multiple Current IO records</Summary>
    ''' <param name="siteID">Site being accessed (used to create connections)</param>
    ''' <param name="ioXmlToWrite">IO data, as XML</param>
    ''' <returns>Success</returns>
    ''' <remarks>
    ''' When change arrays are reduced to constant size, this method disappears.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Private mobjStatBuilder_UpdateCurrentIOMultiple As New StatisticBuilder

    ''' <summary>
    ''' Same pattern as UpdateCurrentHealthMultiple, but for I/O values, using stored procedure
    ''' csp_UpdateCurrentIOMultipleR2.
    ''' </summary>
    Public Function UpdateCurrentIOMultiple(ByVal siteID As String, ByVal ioXmlToWrite As String) As Boolean

        Dim blnSuccess As Boolean = True
        Dim cn As IDbConnection = Nothing

        mobjStatBuilder_UpdateCurrentIOMultiple.StartTiming(False)
        Try
            Try
                ' Open connection
                cn = Me.GetNewReadWriteConnection(siteID)
                If cn Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0064", "Cannot update CurrentIO records; Cannot open connection")
                    Return False
                End If

                Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_UpdateCurrentIOMultipleR2")
                With cmd
                    .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                    .AddNewParameter("@xNewIO", DbType.Xml, ioXmlToWrite, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                End With

                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0065", "Cannot update CurrentIO records; Cannot execute stored procedure.", ex)
                    blnSuccess = False
                Finally
                    cn.Close()
                    cn = Nothing
                End Try
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0066", "Cannot update CurrentIO records.", ex)
                Return False
            End Try

        Finally
            ' Time statistic
            mobjStatBuilder_UpdateCurrentIOMultiple.StopTiming(False)

            ' Close connection if necessary
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

        ' Success
        Return blnSuccess

    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Clear Current IO table</summary>
    ''' <param name="siteIDForConnectionStr">Site to connect to</param>
    ''' <param name="siteIDForQuery">Site to delete</param>
    ''' <returns>Success</returns>
    ''' <remarks></remarks>
    '''--------------------------------------------------------------------------
    Public Function ClearCurrentIO(ByVal siteIDForConnectionStr As String, ByVal siteIDForQuery As String) As Boolean

        Dim cn As IDbConnection = Nothing
        Try
            ' Open connection
            cn = Me.GetNewReadWriteConnection(siteIDForConnectionStr)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0067", "Cannot delete CurrentIO records; Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_ClearCurrentIO")
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteIDForQuery, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' 120 seconds, four times the 30-second ADO.NET default, to allow for a large
                ' delete.
                .CommandTimeout = clngQueryTimeoutForBulkDeleteQueries
            End With

            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0068", "Cannot delete CurrentIO records; Cannot execute stored procedure", ex)
                Return False
            Finally
                cn.Close()
            End Try

            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0069", "Cannot delete CurrentIO records.", ex)
            Return False
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Flags enum: members combine with Or. For example, IncludeHDRChannels Or ReturnRecordIDs = 3.
    ''' </summary>
    <Flags()> Public Enum GetCurrentIORecordOptions
        None = 0
        IncludeHDRChannels = 1
        ReturnRecordIDs = 2
    End Enum

    ''' <summary>
    ''' Both = State Or ResponseXValue = 3. Each bit is tested on its own when the update is built.
    ''' </summary>
    <Flags()> Public Enum UpdateMsgStateFields
        None = 0
        State = 1
        ResponseXValue = 2
        Both = 3
        Xvalue = ResponseXValue
        Result = ResponseXValue
    End Enum

    '''--------------------------------------------------------------------------
    ''' <summary>Get CurrentIO records</summary>
    ''' <param name="siteID">Site to access</param>
    ''' <param name="blnIncludeHDRChannels">True to include HDR channels</param>
    ''' <returns>List of new records, or null if error</returns>
    ''' <remarks></remarks>
    '''--------------------------------------------------------------------------
    Public Function GetCurrentIORecords(ByVal siteID As String, ByVal blnIncludeHDRChannels As Boolean) As IList(Of RealtimeCurrentIO)

        Dim Options As GetCurrentIORecordOptions
        If blnIncludeHDRChannels Then
            ' Options starts at None (0), which is the default for an enum.
            Options = (Options Or GetCurrentIORecordOptions.IncludeHDRChannels)
        End If

        ' Nothing for a Date parameter is DateTime.MinValue, the value the ReplaceMinDateWithNull
        ' option targets. Nothing for the ID list is sent as NULL by the empty-string option.
        Return GetCurrentIORecordsCore(siteID, Nothing, Nothing, Options)
    End Function

    Public Function GetCurrentIORecords2(ByVal siteID As String, ByVal blnIncludeHDRChannels As Boolean, ByVal dtmEarliestTStamp As Date) As IList(Of RealtimeCurrentIO)

        Dim Options As GetCurrentIORecordOptions
        If blnIncludeHDRChannels Then
            Options = (Options Or GetCurrentIORecordOptions.IncludeHDRChannels)
        End If

        Return GetCurrentIORecordsCore(siteID, dtmEarliestTStamp, Nothing, Options)
    End Function

    ' Introduced an extension to return only a given list of <ioID, tStart, tEnd> covered by this client
    '''--------------------------------------------------------------------------
    ''' <summary>GetCurrentIORecords3</summary>
    ''' <param name="siteID">Site to access</param>
    ''' <param name="dtmEarliestTStamp">latest TStamp on client side</param>
    ''' <param name="strIOIDList">[iocode,tStart,tEnd] triplets</param>
    ''' <returns>List of new records (with or without HDR channels), or null if error</returns>
    ''' <remarks>In this function, we expect the GetCurrentIO to return HDR channel. If we don't want it, we just filter it off in client side. It isnot
    ''' very efficient, but cannot do much about this.</remarks>
    '''--------------------------------------------------------------------------
    Public Function GetCurrentIORecords3(ByVal siteID As String, ByVal dtmEarliestTStamp As Date, ByVal strIOIDList As String, ByVal blnReturnRecordIDs As Boolean) As IList(Of RealtimeCurrentIO)
        ' HDR channels are always requested here. Any filtering of them is left to the caller.
        Dim options As GetCurrentIORecordOptions = GetCurrentIORecordOptions.IncludeHDRChannels
        If blnReturnRecordIDs Then options = options Or GetCurrentIORecordOptions.ReturnRecordIDs

        Return GetCurrentIORecordsCore(siteID, dtmEarliestTStamp, strIOIDList, options)
    End Function

    Private mobjStatBuilder_GetCurrentIORecordsCore As StatisticBuilder

    ''' <summary>
    ''' Shared body of the three GetCurrentIORecords overloads. The result keeps the order the
    ''' stored procedure returns, and duplicates are kept.
    ''' </summary>
    Private Function GetCurrentIORecordsCore(ByVal siteID As String, ByVal dtmEarliestTStamp As Date, ByVal strIOIDList As String, ByVal options As GetCurrentIORecordOptions) As IList(Of RealtimeCurrentIO)

        ' Local variables
        Dim cn As IDbConnection = Nothing
        Dim records As IList(Of RealtimeCurrentIO) = Nothing

        ' Execute command and build record list
        mobjStatBuilder_GetCurrentIORecordsCore.StartTiming(False)
        Try
            cn = Me.GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0127", "Cannot load CurrentIO records; Cannot open connection")
                Return Nothing
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_GetCurrentIO2")
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@earliestDate", DbType.DateTime, dtmEarliestTStamp, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                ' A size of -1 declares an unbounded varchar(max) parameter, so a long triplet
                ' list is not cut to a fixed length.
                .AddNewParameter("@ioIDs", DbType.AnsiString, -1, strIOIDList, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' Masking with And yields 0 when the flag is clear and the flag's own value (2
                ' here, 1 for HDR) when it is set. That value is what goes into the Boolean
                ' parameter.
                .AddNewParameter("@returnRecordIDs", DbType.Boolean, options And (GetCurrentIORecordOptions.ReturnRecordIDs), ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@includeHDRChannels", DbType.Boolean, options And (GetCurrentIORecordOptions.IncludeHDRChannels), ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With

            If Not LoadCurrentIORecordsIntoList(siteID, cn, cmd, records) Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0128", "Cannot load CurrentIO records.")
                Return Nothing
            End If

            Return records
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0129", "Cannot load CurrentIO records.", ex)
            Return Nothing
        Finally
            mobjStatBuilder_GetCurrentIORecordsCore.StopTiming(False)
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Load records into List(Of)</summary>
    ''' <param name="siteID">Site being accessed (used to create connections)</param>
    ''' <param name="cn">Connection to use</param>
    ''' <param name="cmd">Command object to load from</param>
    ''' <param name="records">List; will be created if null</param>
    ''' <returns>True==success; False==DB or application error</returns>
    ''' <remarks>This method is used to allow child classes to use the core
    ''' logic in this layer, without this class needing to know the specific
    ''' child class.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Private Function LoadCurrentIORecordsIntoList(ByVal siteID As String, ByVal cn As IDbConnection, ByVal cmd As IDbCommand, ByRef records As IList(Of RealtimeCurrentIO)) As Boolean

        ' Local variables
        Dim dr As IDataReader = Nothing
        Dim blnSuccess As Boolean

        Try
            ' Create output list if necessary
            If records Is Nothing Then
                records = New List(Of RealtimeCurrentIO)
            End If

            ' Execute command
            blnSuccess = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, dr, CommandBehavior.Default)
            If blnSuccess = False Then
                Return False
            End If

            ' Read each record and add to list
            Do While dr.Read()
                Dim record As RealtimeCurrentIO = LoadCurrentIORecordObjectFromCurrentRecord(dr)
                If record IsNot Nothing Then records.Add(record)
            Loop

            ' Success
            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0130", "Cannot load CurrentIO records.", ex)
            Return False
        Finally
            If dr IsNot Nothing Then dr.Close()
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Load a record from a data reader</summary>
    ''' <param name="dr">DataReader positioned to the record which needs to be 
    ''' loaded)</param>
    ''' <returns>Record with values loaded.</returns>
    ''' <remarks>This method is used to allow child classes to use the core
    ''' logic in this layer, without this class needing to know the specific
    ''' child class.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Private Function LoadCurrentIORecordObjectFromCurrentRecord(ByVal dr As IDataReader) As RealtimeCurrentIO
        Dim GUID As Nullable(Of Guid) = dr.GetGuidSafe(0)
        Dim strIOSiteID As String = dr.GetStringSafe(1)

        ' The site ID comes from column 1 of the row, not from the siteID used to connect, so each
        ' record carries the site it belongs to.
        Dim record As New RealtimeCurrentIO(strIOSiteID)
        With record
            .RecordGUID = GUID
            .IOID = dr.GetStringSafe(2)
            ' A NULL timestamp becomes DateTime.MinValue. NValue, by contrast, stays nullable.
            .TStamp = dr.GetDateTimeSafe(3).GetValueOrDefault()
            .NValue = dr.GetDecimalSafe(4)
            .XValue = dr.GetStringSafe(5)
        End With
        Return record
    End Function

#End Region

#Region " Message Methods "

    '''--------------------------------------------------------------------------
    ''' <exclude/>
    ''' <summary>Update the state of a message record</summary>
    ''' <param name="record">Record with values to use for update; Record GUID
    ''' and SiteID must be set</param>
    ''' <returns>Success</returns>
    ''' <remarks>Use UpdateMsgState(siteID, recordGuid, state) or
    ''' UpdateMsgResponseXValue(siteID, recordGuid, responseXValue) in 
    ''' preference to this method if not changing both fields
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Public Function UpdateMsgState2(ByVal record As IRealtimeMsgRecord, ByVal fieldsToUpdate As UpdateMsgStateFields) As Boolean

        Try
            If record Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0111", "Cannot update Message record.")
                Return False
            End If
            If Not record.RecordGUID.HasValue Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0112", "Cannot update Message record.")
                Return False
            End If

            With record
                ' ResponseXValue is only passed when its flag is set. Otherwise Nothing is sent,
                ' and @updateResponse is False anyway.
                If (fieldsToUpdate And UpdateMsgStateFields.ResponseXValue) <> UpdateMsgStateFields.None Then
                    ' GetValueOrDefault cannot fall back to the default here, because HasValue was
                    ' checked above.
                    Return Me.UpdateMsgState(.SiteID, .RecordGUID.GetValueOrDefault(), .State, .ResponseXValue, fieldsToUpdate)
                Else
                    Return Me.UpdateMsgState(.SiteID, .RecordGUID.GetValueOrDefault(), .State, Nothing, fieldsToUpdate)
                End If
            End With
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0113", "Cannot update Message record.", ex)
            Return False
        End Try

    End Function

    '''--------------------------------------------------------------------------
    ''' <exclude/>
    ''' <summary>Update the state of a message record -- to 
    ''' UpdateMessageProcessingState(lngMessageId, strNewState)</summary>
    ''' <param name="siteID">SiteID of record to update</param>
    ''' <param name="recordGuid">GUID of record to update</param>
    ''' <param name="state">State to set</param>
    ''' <param name="responseXValue">Response to set (XML)</param>
    ''' <returns>Success</returns>
    ''' <remarks>If the new value of state is null, the state field will
    ''' not be updated.  If the new value of responseXValue is null, the 
    ''' responseXValue field will not be updated.  To set the field to null,
    ''' you must empty the string.  (The underlying database method uses 
    ''' IsNull(), which doesn't differentiate null and empty string.)
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Public Function UpdateMsgState(ByVal siteID As String, ByVal recordGuid As Guid, ByVal state As String, ByVal responseXValue As String, ByVal fieldsToUpdate As UpdateMsgStateFields) As Boolean

        Dim blnSuccess As Boolean = True
        Dim cn As IDbConnection = Nothing

        Try
            ' Open connection
            cn = Me.GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0114", "Cannot update Message record; Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_UpdateMessage")
            With cmd
                .AddNewParameter("@recordID", DbType.Guid, recordGuid, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                ' An empty state string is sent as NULL.
                .AddNewParameter("@state", DbType.AnsiString, 255, state, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@xResponse", DbType.Xml, responseXValue, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                ' These Boolean flags, not the null-ness of the values, decide which columns the
                ' stored procedure updates. A null state with @updateState True is still passed to
                ' it.
                .AddNewParameter("@updateState", DbType.Boolean, (fieldsToUpdate And UpdateMsgStateFields.State) <> UpdateMsgStateFields.None, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@updateResponse", DbType.Boolean, (fieldsToUpdate And UpdateMsgStateFields.ResponseXValue) <> UpdateMsgStateFields.None, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With

            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0115", "Cannot update Message record; Cannot execute stored procedure.", ex)
                blnSuccess = False
            Finally
                cn.Close()
                cn = Nothing
            End Try

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0116", "Cannot update Message record.", ex)
            Return False
        Finally
            ' Close connection if necessary
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

        ' Success
        Return blnSuccess

    End Function

    '''--------------------------------------------------------------------------
    ''' <exclude/>
    ''' <summary>Update the state of several message records at once</summary>
    ''' <param name="siteID">SiteID of records to update</param>
    ''' <param name="commaDelimitedRecordGuidList">GUIDs of records to update</param>
    ''' <param name="state">State to set</param>
    ''' <returns>Success</returns>
    ''' <remarks>If the new value of state is null, the state field will
    ''' not be updated.  If the new value of responseXValue is null, the 
    ''' responseXValue field will not be updated.  To set the field to null,
    ''' you must empty the string.  (The underlying database method uses 
    ''' IsNull(), which doesn't differentiate null and empty string.)
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Public Function UpdateMsgsState(ByVal siteID As String, ByVal commaDelimitedRecordGuidList As String, ByVal state As String) As Boolean

        Dim blnSuccess As Boolean = True
        Dim cn As IDbConnection = Nothing

        Try
            ' Open connection
            cn = Me.GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0139", "Cannot update Message records; Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_UpdateMessagesState")
            With cmd
                ' The whole GUID list goes in one varchar(max) parameter, so the update runs in a
                ' single call. An empty list is sent as NULL.
                .AddNewParameter("@recordIDs", DbType.AnsiString, -1, commaDelimitedRecordGuidList, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@state", DbType.AnsiString, 255, state, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
            End With

            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0140", "Cannot update Message records; Cannot execute stored procedure.", ex)
                blnSuccess = False
            Finally
                cn.Close()
                cn = Nothing
            End Try
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0141", "Cannot update Message records.", ex)
            Return False
        Finally
            ' Close connection if necessary
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

        ' Success
        Return blnSuccess

    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Create a Message record</summary>
    ''' <param name="recordGuid">(Output) GUID of new record</param>
    ''' <param name="siteID">SiteID of record</param>
    ''' <param name="msgClass">Class of record</param>
    ''' <param name="msgXValue">Message contents (as XML)</param>
    ''' <param name="source">Source (where message is coming from)</param>
    ''' <param name="destination">Destination (where message is going to)</param>
    ''' <param name="recordSource">Record Source</param>
    ''' <returns>Success</returns>
    ''' <remarks>
    ''' If the stored proc runs to completion, the sproc call returns the
    '''GUID for the new record. If there are any errors, the GUID of the new 
    '''record is returned as a 0-length string.
    '''</remarks>
    '''--------------------------------------------------------------------------
    Public Function CreateMsgRecord(ByRef recordGuid As String, ByVal siteID As String, ByVal msgClass As String, ByVal msgXValue As String, ByVal source As String, ByVal destination As String, ByVal recordSource As String) As Boolean
        Dim blnSuccess As Boolean = True
        Dim cn As IDbConnection = Nothing

        Try
            ' Open connection
            cn = Me.GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0159", "Cannot insert Message records Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_InsertMessage")
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@msgClass", DbType.AnsiString, 50, msgClass, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@msgXValue", DbType.Xml, msgXValue, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@source", DbType.AnsiString, 50, source, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@destination", DbType.AnsiString, 50, destination, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' New messages are always inserted with a NULL state.
                .AddNewParameter("@state", DbType.AnsiString, 255, Nothing, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@recordSource", DbType.AnsiString, 255, recordSource, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
            End With

            Try
                ' ExecuteScalar returns the first column of the first row. If that is NULL or
                ' absent, recordGuid keeps whatever value the caller passed in, and the call still
                ' reports success.
                Dim o As Object = cmd.ExecuteScalar()
                If o IsNot Nothing AndAlso Not IsDBNull(o) Then
                    recordGuid = o.ToString()
                End If
                ' This return runs after the Finally below closes the connection. The Return False
                ' at the end of the method is reached only from the catch path.
                Return True
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0160", "Cannot insert Message record; Cannot execute stored procedure.", ex)
                blnSuccess = False
            Finally
                cn.Close()
                cn = Nothing
            End Try
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0161", "Cannot insert Message record.", ex)
            Return False
        Finally
            ' Close connection if necessary
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

        ' Failure
        Return False

    End Function

    '''--------------------------------------------------------------------------
    ''' <exclude/>
    ''' <summary>Delete a message record</summary>
    ''' <param name="siteID">Site ID of record</param>
    ''' <param name="recordGuid">GUID of record to delete</param>
    ''' <returns>Success</returns>
    ''' <remarks></remarks>
    '''--------------------------------------------------------------------------
    Public Function DeleteMsgRecord(ByVal siteID As String, ByVal recordGuid As Guid) As Boolean

        Dim blnSuccess As Boolean = True
        Dim cn As IDbConnection = Nothing

        Try
            ' Open connection
            cn = Me.GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0117", "Cannot delete Message record; Cannot open connection")
                Return False
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_DeleteMessage")
            With cmd
                .AddNewParameter("@recordID", DbType.Guid, recordGuid, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With

            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0118", "Cannot delete Message record; Cannot execute stored procedure.", ex)
                blnSuccess = False
            Finally
                cn.Close()
                cn = Nothing
            End Try
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0119", "Cannot delete Message record.", ex)
            Return False
        Finally
            ' Close connection if necessary
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

        ' Success
        Return blnSuccess

    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Get single message record</summary>
    ''' <param name="siteID">Site to access</param>
    ''' <param name="recordGuid">GUID of record to read</param>
    ''' <returns>Record, or nothing if error</returns>
    ''' <remarks></remarks>
    '''--------------------------------------------------------------------------
    Public Function GetMessageRecord(ByVal siteID As String, ByVal recordGuid As String) As IRealtimeMsgRecord

        ' Local variables
        Dim cn As IDbConnection = Nothing
        Dim records As IList(Of IRealtimeMsgRecord) = Nothing

        ' Execute command and build record list
        Try
            cn = Me.GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0162", "Cannot load Message record; Cannot open connection")
                Return Nothing
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_GetMessageR3")
            With cmd
                ' The GUID arrives as a string and is converted here before being bound as a Guid
                ' parameter.
                .AddNewParameter("@recordID", DbType.Guid, ZZStringConversion.ConvertStringToGuid(recordGuid, Nothing), ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With

            ' Passing Nothing as the expected class skips the class check, so the row always comes
            ' back as a generic RealtimeMsgRecord.
            If Not LoadMessageRecordsIntoList(siteID, cn, cmd, Nothing, records) Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0163", "Cannot load Message record.")
            End If

            ' Return record if found
            If Not records Is Nothing AndAlso records.Count <> 0 Then
                Return records.Item(0)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0164", "Cannot load Message records.", ex)
            Return Nothing
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    Private mobjStatBuilder_GetNewMessageRecords As StatisticBuilder


    '''--------------------------------------------------------------------------
    ''' <summary>Get new message records</summary>
    ''' <param name="siteID">Site to access</param>
    ''' <param name="msgClass">Class of message to retrieve</param>
    ''' <param name="expectedMsgClass">(Optional) Specifc message type; to return
    ''' if specified.
    ''' </param>
    ''' <param name="newState">Parameter to underlying DB method, which this
    ''' model does not support</param>
    ''' <param name="source">Source parameter to filter by, or null for no filter</param>
    ''' <param name="destination">Destination parameter to filter by, or null for no filter</param>
    ''' <returns>List of new records, or null if error</returns>
    ''' <remarks>
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Public Function GetNewMessageRecords(ByVal siteID As String, ByVal msgClass As String, Optional ByVal expectedMsgClass As String = Nothing, Optional ByVal newState As String = Nothing, Optional ByVal source As String = Nothing, Optional ByVal destination As String = Nothing) As IList(Of IRealtimeMsgRecord)

        ' The public entry point never sets maxRecordsToReturn, so @topCount is always 0 from
        ' here.
        Return GetNewMessageRecordsCore(siteID, msgClass, expectedMsgClass, newState, source, destination)

    End Function

    ''' <summary>
    ''' Fetches new messages in one stored-procedure call, passing newState through to it. Source
    ''' and destination are sent as NULL when empty or Nothing.
    ''' </summary>
    Private Function GetNewMessageRecordsCore(ByVal siteID As String, ByVal msgClass As String, Optional ByVal expectedMsgClass As String = Nothing, Optional ByVal newState As String = Nothing, Optional ByVal source As String = Nothing, Optional ByVal destination As String = Nothing, Optional ByVal maxRecordsToReturn As Integer = 0) As IList(Of IRealtimeMsgRecord)

        ' Local variables
        Dim cn As IDbConnection = Nothing
        Dim records As IList(Of IRealtimeMsgRecord) = Nothing

        ' Execute command and build record list
        mobjStatBuilder_GetNewMessageRecords.StartTiming(False)
        Try
            cn = Me.GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0120", "Cannot load Message records; Cannot open connection")
                Return Nothing
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_GetNewMessagesAndSetStateR4")
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@msgClass", DbType.AnsiString, 50, msgClass, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@newState", DbType.AnsiString, 255, newState, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@source", DbType.AnsiString, 50, source, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@destination", DbType.AnsiString, 50, destination, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@topCount", DbType.Int32, maxRecordsToReturn, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With

            If Not LoadMessageRecordsIntoList(siteID, cn, cmd, expectedMsgClass, records) Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0121", "Cannot load Message records.")
                Return Nothing
            End If

            Return records

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0122", "Cannot load Message records.", ex)
            Return Nothing
        Finally
            mobjStatBuilder_GetNewMessageRecords.StopTiming(False)
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Load records into List(Of)</summary>
    ''' <param name="siteID">Site being accessed (used to create connections)</param>
    ''' <param name="cn">Connection to use</param>
    ''' <param name="cmd">Command object to load from</param>
    ''' <param name="expectedMsgClass">Expected msg class</param>
    ''' <param name="records">List; will be created if null</param>
    ''' <returns>True==success; False==DB or application error</returns>
    ''' <remarks>This method is used to allow child classes to use the core
    ''' logic in this layer, without this class needing to know the specific
    ''' child class.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Private Function LoadMessageRecordsIntoList(ByVal siteID As String, ByVal cn As IDbConnection, ByVal cmd As IDbCommand, ByVal expectedMsgClass As String, ByRef records As IList(Of IRealtimeMsgRecord)) As Boolean

        ' Local variables
        Dim dr As IDataReader = Nothing
        Dim blnSuccess As Boolean

        Try
            ' Create output list if necessary
            If records Is Nothing Then
                records = New List(Of IRealtimeMsgRecord)
            End If

            ' Execute command
            blnSuccess = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, dr, CommandBehavior.Default)
            If blnSuccess = False Then
                Return False
            End If

            ' Read each record and add to list
            Do While dr.Read()
                Dim record As IRealtimeMsgRecord = LoadMessageRecordObjectFromCurrentRecord(dr, expectedMsgClass)
                If record IsNot Nothing Then records.Add(record)
            Loop

            ' Success
            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0123", "Cannot load Message records.", ex)
            Return False
        Finally
            If dr IsNot Nothing Then dr.Close()
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Load a record from a data reader</summary>
    ''' <param name="dr">DataReader positioned to the record which needs to be 
    ''' loaded)</param>
    ''' <param name="expectedMsgClass">Type of object expected</param>
    ''' <returns>Record with values loaded, or Nothing if the message type 
    ''' does not match the class being requested.</returns>
    ''' <remarks>This method is used to allow child classes to use the core
    ''' logic in this layer, without this class needing to know the specific
    ''' child class.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Private Function LoadMessageRecordObjectFromCurrentRecord(ByVal dr As IDataReader, ByVal expectedMsgClass As String) As IRealtimeMsgRecord

        ' Local variables
        Dim recordGuid As Nullable(Of Guid) = dr.GetGuidSafe(0)
        Dim siteID As String = dr.GetStringSafe(1)
        Dim msgClass As String = dr.GetStringSafe(2)

        Dim record As IRealtimeMsgRecord

        ' Check input
        If Not String.IsNullOrEmpty(expectedMsgClass) Then
            ' This comparison ignores case, so "c6iocommand" matches "C6IOCOMMAND" here.
            If String.Compare(expectedMsgClass, msgClass, True) <> 0 Then
                ' If the msg class to expect is a comma-delimited list of types...
                If Not Array.Exists(expectedMsgClass.Split(","c), Function(s) String.Compare(s.Trim(), msgClass, True) = 0) Then
                    ' The record does not match the class expected in this routine. -- An error
                    MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0124", String.Format("Cannot load Message record; message type '{0}' is not an expected value ('{1}').", msgClass, expectedMsgClass), "GUID=" & recordGuid.ToString)
                    ' A mismatched row is logged and skipped, not treated as fatal. The loop adds
                    ' only non-Nothing records, so the remaining rows are still read.
                    Return Nothing
                End If
            End If
            ' We already know what the message class is, because we've read it.
            ' Just make sure the required class is the same one...
            record = GetNewInstanceOfSpecificMessageRecord(msgClass, siteID, recordGuid)
        Else
            ' No message was specified. The child classes don't care, so
            ' return a generic message record
            record = New RealtimeMsgRecord(siteID, recordGuid, msgClass)
        End If

        If record IsNot Nothing Then
            With record
                .MsgXValue = dr.GetStringSafe(3)
                .Source = dr.GetStringSafe(4)
                .Destination = dr.GetStringSafe(5)
                .State = dr.GetStringSafe(6)
                .ResponseXValue = dr.GetStringSafe(7)

                ' Picks the column layout by width. With 11 or more columns, ResponseValue is at
                ' index 8, RecordSource at 9 and the creation time at 10. With fewer, there is no
                ' ResponseValue column, so RecordSource moves to 8 and the creation time to 9.
                ' Reading index 8 as ResponseValue without this check would shift every later
                ' field by one.
                If dr.FieldCount >= 5 + 6 Then        'added .ResponseValue in v6.0
                    .ResponseValue = dr.GetStringSafe(8)    'since this is read before .RecordSource, be sure there is a field here!
                    .RecordSource = dr.GetStringSafe(9)
                    ' A NULL creation time becomes DateTime.MinValue.
                    .RecordCreationTime = dr.GetDateTimeSafe(10).GetValueOrDefault()
                Else
                    ' In the narrow layout ResponseValue is set to Nothing rather than left unset,
                    ' so records from either layout have the same shape.
                    .ResponseValue = Nothing                'kludge for MR 
                    .RecordSource = dr.GetStringSafe(8)
                    .RecordCreationTime = dr.GetDateTimeSafe(9).GetValueOrDefault()
                End If
            End With
        End If
        Return record
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Get an object of a specific message record type</summary>
    ''' <param name="msgClass">Expected message type; If not a specific type,
    ''' returns a generic record</param>
    ''' <param name="siteID">Site ID used to create record</param>
    ''' <param name="recordGuid">Record GUID used to create record</param>
    ''' <returns>Object</returns>
    ''' <remarks>
    ''' If there is a specific subclass defined for the message type, we should
    ''' return an instance of that class; otherwise, we should return a generic
    ''' <see cref="RealtimeMsgRecord"></see>. </remarks>
    '''--------------------------------------------------------------------------
    Private Function GetNewInstanceOfSpecificMessageRecord(ByVal msgClass As String, ByVal siteID As String, ByVal recordGuid As Nullable(Of Guid)) As IRealtimeMsgRecord

        ' NOTE:  This method should not be used for individual getting of 
        '        messages, only for getting runs of certain message types.

        Select Case UCase(msgClass)
            ' UCase makes the class match case-insensitive. Every class, this one included,
            ' currently yields a plain RealtimeMsgRecord.
            Case "C6IOCOMMAND"
                Return New RealtimeMsgRecord(siteID, recordGuid, msgClass)
        End Select

        Return New RealtimeMsgRecord(siteID, recordGuid, msgClass)
    End Function

#End Region

#Region " SyncLog Methods "

    Private mobjStatBuilder_GetNewSyncLogRecords As StatisticBuilder

    ''' <summary>
    ''' Reads all sync-log entries for the site. The command has no parameters, so nothing is
    ''' filtered on this side.
    ''' </summary>
    Public Function GetNewSyncLogRecords(ByVal siteId As String) As IList(Of RealtimeSyncLogRecord)

        ' Local variables
        Dim cn As IDbConnection = Nothing
        Dim records As IList(Of RealtimeSyncLogRecord) = Nothing

        ' Execute command and build record list
        Try
            cn = Me.GetNewReadWriteConnection(siteId)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0170", "Cannot load SyncLog records; Cannot open connection")
                Return Nothing
            End If

            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_GetSyncLogEntries")

            If Not LoadSyncLogRecordsIntoList(siteId, cn, cmd, records) Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0171", "Cannot load SyncLog records.")
            End If

            Return records

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0172", "Cannot load SyncLog records.", ex)
            Return Nothing
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Load records into List(Of)</summary>
    ''' <param name="siteID">Site being accessed (used to create connections)</param>
    ''' <param name="cn">Connection to use</param>
    ''' <param name="cmd">Command object to load from</param>
    ''' <param name="records">List; will be created if null</param>
    ''' <returns>True==success; False==DB or application error</returns>
    ''' <remarks>This method is used to allow child classes to use the core
    ''' logic in this layer, without this class needing to know the specific
    ''' child class.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Private Function LoadSyncLogRecordsIntoList(ByVal siteID As String, ByVal cn As IDbConnection, ByVal cmd As IDbCommand, ByRef records As IList(Of RealtimeSyncLogRecord)) As Boolean

        ' Local variables
        Dim dr As IDataReader = Nothing
        Dim blnSuccess As Boolean

        Try
            ' Create output list if necessary
            If records Is Nothing Then
                records = New List(Of RealtimeSyncLogRecord)
            End If

            ' Execute command
            blnSuccess = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, dr, CommandBehavior.Default)
            If blnSuccess = False Then
                Return False
            End If

            ' Read each record and add to list
            Do While dr.Read()
                Dim record As RealtimeSyncLogRecord = LoadSyncLogRecordObjectFromCurrentRecord(dr)
                If record IsNot Nothing Then records.Add(record)
            Loop

            ' Success
            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0173", "Cannot load SyncLog records.", ex)
            Return False
        Finally
            If dr IsNot Nothing Then dr.Close()
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    '''--------------------------------------------------------------------------
    ''' <summary>Load a record from a data reader</summary>
    ''' <param name="dr">DataReader positioned to the record which needs to be 
    ''' loaded)</param>
    ''' <returns>Record with values loaded.</returns>
    ''' <remarks>This method is used to allow child classes to use the core
    ''' logic in this layer, without this class needing to know the specific
    ''' child class.
    ''' </remarks>
    '''--------------------------------------------------------------------------
    Private Function LoadSyncLogRecordObjectFromCurrentRecord(ByVal dr As IDataReader) As RealtimeSyncLogRecord

        ' Column 0 is not read; the record is built from columns 1 to 8 only.
        Dim tStamp As String = dr.GetStringSafe(1)
        Dim process As String = dr.GetStringSafe(2)
        Dim jobID As String = dr.GetStringSafe(3)
        Dim procID As String = dr.GetStringSafe(4)
        Dim jobTime As String = dr.GetStringSafe(5)
        Dim timeDelta As String = dr.GetStringSafe(6)
        Dim severity As String = dr.GetStringSafe(7)
        Dim logEntry As String = dr.GetStringSafe(8)

        Return New RealtimeSyncLogRecord(tStamp, process, jobID, procID, jobTime, timeDelta, severity, logEntry)
    End Function

#End Region

#Region " Other Methods "

#Region " DeleteOldMessageRecords "

    ''' -------------------------------------------------------------------------
    ''' <summary>Delete message records which are so old that they are no
    ''' longer relevant</summary>
    ''' <param name="siteID">SiteID of records that should be deleted</param>
    ''' <param name="msgClass">Class of messages to delete</param>
    ''' <param name="earliestDateToKeep">Earliest date to keep</param>
    ''' <param name="deleteRecordsWithNullState">True to delete records with null
    '''     status.</param>
    ''' <param name="countOfRecordsDeleted">(Output) Count of records deleted</param>
    ''' <returns>True==success, False==failure</returns>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------
    Public Function DeleteOldMessageRecords(ByVal siteID As String, _
            ByVal msgClass As String, _
            ByVal earliestDateToKeep As DateTime, _
            Optional ByVal deleteRecordsWithNullState As Boolean = False, _
            Optional ByRef countOfRecordsDeleted As Integer = 0) _
            As Boolean


        ' ------------------------------------------
        ' Setup variables

        ' Return value
        Dim blnReturn As Boolean = True

        ' Database connection
        Dim cn As IDbConnection = Nothing

        ' Data reader
        Dim dr As IDataReader = Nothing


        Try
            ' ------------------------------------------
            ' Open connection
            cn = Me.GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0137", "Cannot delete old Message records; Cannot open connection")
                Return False
            End If


            ' ------------------------------------------
            ' Create command
            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_DeleteOldMessagesR3")

            ' ------------------------------------------
            ' Add parameters
            With cmd

                ' Input parameters
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@msgClass", DbType.AnsiString, 50, msgClass, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@earliestDateToKeep", DbType.DateTime, earliestDateToKeep, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@deleteRecordsWithNullState", DbType.Boolean, deleteRecordsWithNullState, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                ' 120 seconds, as in ClearCurrentIO, because a purge can touch many rows.
                .CommandTimeout = clngQueryTimeoutForBulkDeleteQueries

            End With

            ' ------------------------------------------
            ' Execute command and read results
            blnReturn = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, cn, dr, CommandBehavior.Default)
            If blnReturn = True Then
                ' The stored procedure is expected to return the deleted count as the first column
                ' of a result row. With no row, the method returns False and countOfRecordsDeleted
                ' keeps its incoming value.
                If dr.Read Then
                    ' A NULL count reads as 0.
                    countOfRecordsDeleted = dr.GetInt32Safe(0).GetValueOrDefault
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0138", "Cannot delete old Message records.", ex)
            Return False
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

    End Function

#End Region

#Region " GetDBBackupStatus "
    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' Gets database backup status of the last backup.
    ''' </summary>
    ''' <param name="siteID">[in] SiteID of db to connect to</param>
    ''' <returns><c>DbBackupStatusSingle</c></returns>
    ''' -------------------------------------------------------------------------
    Public Function GetDBBackupStatus(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As DbBackupStatusSingle

        ' ------------------------------------------------
        ' Setup variables
        ' ------------------------------------------------

        ' Return value
        Dim blnReturn As Boolean = True

        ' Database connection
        Dim cn As IDbConnection = Nothing

        ' Data Reader
        Dim dr As IDataReader = Nothing

        ' Status object
        Dim objStatus As New DbBackupStatusSingle

        Try
            ' ------------------------------------------
            ' Open connection
            cn = Me.GetNewReadWriteConnection(siteID, overrideConnectTimeout)
            If cn Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0000", "Cannot get database backup status; Cannot open connection")
                ' A failed connection is reported through the status object, not as Nothing, so
                ' callers always get a DbBackupStatusSingle back.
                objStatus.SetBackupState(DbBackupStateEnum.ErrorConnectingToDB, Nothing)
                Return objStatus
            End If

            ' ------------------------------------------
            ' Create command
            Dim cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_GetDBBackupStatus")

            ' ------------------------------------------
            ' Execute command and read results
            blnReturn = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, cn, dr, CommandBehavior.Default)
            If blnReturn = False Then
                ' A failed call is reported as ErrorCallingStoredProc; other exceptions are
                ' reported as ErrorOther in the Catch below. This lets callers tell the failure
                ' kinds apart.
                objStatus.SetBackupState(DbBackupStateEnum.ErrorCallingStoredProc, Nothing)
            Else
                objStatus.LoadObjectFromCurrentRecord(dr)
            End If
            Return objStatus

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Err, "C6DBIL-0000", "Cannot get database backup status", ex)
            objStatus.SetBackupState(DbBackupStateEnum.ErrorOther, Nothing)
            Return objStatus
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

    End Function
#End Region

#End Region


#Region "ActiveRecord Methods"

    ''' <summary>
    ''' Static method for running the data sync compare master stored procedure.
    ''' </summary>
    ''' <param name="siteID">[in] SiteID for site to run data sync compare master on</param>
    ''' <param name="forceUserConfigSync">[in] Force a sync (even if we are done)</param>
    ''' <param name="timeoutSeconds">[in,optional] How many seconds to allow the SQL command to run (or Nothing for default)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Async Function RunDataSyncCompareMasterStoredProcAsync(siteID As String, forceUserConfigSync As Boolean, Optional timeoutSeconds As Integer? = Nothing) As Task(Of AsyncCallResult)
        Dim sqlCmd As SqlClient.SqlCommand
        Dim connStr As String
        Dim ret1 As Object

        ' ------------------------------------------------------
        '   Set command up to call dbo.csp_SyncSiteData_CompareMaster
        '         
        '   Note: this needs to be a straight command since there otherwise is a 
        '           SQL/Timeout lock-out issue when calling this stored proc
        '           from sprocs.  i.e the call is normally too long that the SqlCommandTimeout
        '           period would expire in sub-sproc calls. 
        ' ------------------------------------------------------
        sqlCmd = New SqlCommand
        sqlCmd.CommandType = CommandType.StoredProcedure
        sqlCmd.CommandText = "csp_SyncSiteData_CompareMaster"

        ' Add parameters
        With sqlCmd
            .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
            ' The force flag goes straight through as a Boolean input parameter.
            .AddNewParameter("@forceUserConfigSync", DbType.Boolean, forceUserConfigSync, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)

            ' ResetCommandTimeout restores the SqlCommand default of 30 seconds before any
            ' override is applied. A negative or missing timeoutSeconds keeps that default. A
            ' value of 0 means no time limit in ADO.NET.
            .ResetCommandTimeout()
            If timeoutSeconds.HasValue AndAlso timeoutSeconds >= 0 Then
                .CommandTimeout = timeoutSeconds.GetValueOrDefault()
            End If
        End With

        ' ------------------------------------------------------
        '   Fire call and read call results
        ' ------------------------------------------------------
        Try
            connStr = Me.Parent.GetConnectionString_RealtimeDB(siteID)
            ' The command was built without a connection; the helper receives the connection
            ' string separately. This path never uses the GetNewReadWriteConnection overloads or
            ' any connect-timeout override.
            ret1 = Await ZZDatabaseMethods.ExecuteCommandAndReturnScalarAsync(sqlCmd, connStr, True)
            ' The helper returns a failed SQL call as an Exception object instead of throwing it,
            ' so the result has to be type-checked before it is treated as a return code.
            If TypeOf ret1 Is Exception Then
                Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.SqlCallException, DirectCast(ret1, Exception))
            Else
                ' The scalar is mapped by exact value, and these three constants must match what
                ' the stored procedure returns. Any other integer gives Unknown. A NULL result
                ' converts to 0, which also gives Unknown. A non-numeric result makes CType throw,
                ' which becomes ApplicationException.
                Select Case CType(ret1, Integer)
                    Case 676171
                        Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.Success)

                    Case 688453
                        Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.SqlLockout)

                    Case 641519
                        Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.SqlError)
                    Case Else
                        Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.Unknown)
                End Select
            End If

        Catch ex As Exception
            Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.ApplicationException, ex)
        End Try

    End Function

    ''' <summary>
    ''' Static method for running the data sync merge master stored procedure.
    ''' </summary>
    ''' <param name="siteID">[in] SiteID for site to run data sync merge master on</param>
    ''' <param name="timeoutSeconds">[in,optional] How many seconds to allow the SQL command to run (or Nothing for default)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DebuggerStepThrough()> _
    Public Async Function RunDataSyncMergeStoredProcAsync(siteID As String, Optional timeoutSeconds As Integer? = Nothing) As Task(Of AsyncCallResult)
        Dim sqlCmd As SqlClient.SqlCommand
        Dim connStr As String
        Dim ret1 As Object

        ' ------------------------------------------------------
        '   Set command up to call dbo.csp_SyncSiteData_MergeMaster
        '         
        '   Note: this needs to be a straight command since there otherwise is a 
        '           SQL/Timeout lock-out issue when calling this stored proc
        '           from sprocs.  i.e the call is normally too long that the SqlCommandTimeout
        '           period would expire in sub-sproc calls. 
        ' ------------------------------------------------------
        sqlCmd = New SqlCommand
        sqlCmd.CommandType = CommandType.StoredProcedure
        sqlCmd.CommandText = "csp_SyncSiteData_MergeMaster"

        ' Add parameters
        With sqlCmd
            .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)

            ' Same timeout rule as the compare call: reset to the 30-second default, then override
            ' only with a non-negative value, where 0 means unlimited.
            .ResetCommandTimeout()
            If timeoutSeconds.HasValue AndAlso timeoutSeconds >= 0 Then
                .CommandTimeout = timeoutSeconds.GetValueOrDefault()
            End If
        End With

        ' ------------------------------------------------------
        '   Fire call and read call results
        ' ------------------------------------------------------
        Try
            connStr = Me.Parent.GetConnectionString_RealtimeDB(siteID)
            ret1 = Await ZZDatabaseMethods.ExecuteCommandAndReturnScalarAsync(sqlCmd, connStr, True)
            If TypeOf ret1 Is Exception Then
                Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.SqlCallException, DirectCast(ret1, Exception))
            Else
                ' Same return-code mapping as the compare call. Both methods must be changed
                ' together if the stored procedures' codes change.
                Select Case CType(ret1, Integer)
                    Case 676171
                        Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.Success)

                    Case 688453
                        Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.SqlLockout)

                    Case 641519
                        Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.SqlError)
                    Case Else
                        Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.Unknown)
                End Select
            End If

        Catch ex As Exception
            Return New AsyncCallResult(AsyncCallResult.AsyncCallResultEnum.ApplicationException, ex)
        End Try

    End Function
#End Region


#Region "Disposal Methods"

    ''' <summary>
    ''' To detect redundant calls
    ''' </summary>
    ''' <remarks></remarks>
    Private disposedValue As Boolean

    ''' <summary>
    ''' NOT USED: moving to a per-thread singleton paradigm to save database connections/pooling.
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' NOT USED: moving to a per-thread singleton paradigm to save database connections/pooling.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
