' Reads and writes configuration records in the config database for one site at a time, through
' stored procedures chosen by whether the config table or the user config table is targeted. Read
' methods build a command and let ZZDatabaseMethods execute it against the site's connection
' string from the DBILMain parent. They then turn each row into a typed record, reporting bad rows
' through RaiseMessage and carrying on with the rest. Lookup saves funnel through
' SaveLookupRecordCore into SaveConfigRecord, which can clear the lookup cache for the class,
' resolves the record's GUID by matching the item name against stored XML when none is known, and
' writes the GUID returned by the procedure back to the caller. Batch saves split items into those
' without a GUID, saved singly, and those with one, sent together as an XML fragment in one call.
' Each method opens and closes its own connection, and three StatisticBuilder fields time the
' lookup reads, batch saves and single saves.
Imports System.Xml
Imports System.Text

Imports Lantarel.C6.Messages
Imports System.Data.Common

''' <summary>
''' Implements ICedarDB so callers can get connections and records for the config database.
''' </summary>
Public Class CedarDBConfig
    Implements ICedarDB
    Implements IDisposable

    ''' <summary>
    ''' Supplies the config database connection strings for each site; every connection method below
    ''' routes through it.
    ''' </summary>
    Protected mParent As DBILMain

    ''' <summary>
    ''' Cleared for a site, table and class before lookup items of that class are saved; each clear
    ''' is skipped while this is Nothing.
    ''' </summary>
    Private mobjLookupCache As ConfigLookupCache

    ''' <summary>
    ''' Timing shared by GetLookupRecords, GetConfigRecordsAsXml and GetLookupRecordsAsXml; each
    ''' starts it before building its command and stops it in its Finally block.
    ''' </summary>
    Private mobjStatBuilder_GetLookupRecords As New StatisticBuilder
    ''' <summary>
    ''' Times only the batch part of SaveUserConfigLookupItemsCore, from choosing the procedure to
    ''' closing the connection.
    ''' </summary>
    Private mobjStatBuilder_SaveUserConfigLookupItems As New StatisticBuilder
    ''' <summary>
    ''' Times each single-record save in SaveConfigRecord, including the GUID lookup and the
    ''' procedure call.
    ''' </summary>
    Private mobjStatBuilder_SaveConfigRecord As New StatisticBuilder

    ''' <summary>
    ''' Friend, so only code in this assembly, holding the owning DBILMain, creates an instance.
    ''' </summary>
    Friend Sub New(ByVal parent As DBILMain)
        mParent = parent
    End Sub

    Public ReadOnly Property DBDescription As String Implements ICedarDB.DBDescription
        <System.Diagnostics.DebuggerStepThrough()> Get
            ' Fixed label for this database; it does not vary by site.
            Return "ConfigDB"
        End Get
    End Property

    Public Function GetConnectionString(ByVal siteID As String) As String Implements ICedarDB.GetConnectionString
        ' Both overloads defer to the parent; the second also hands it a connect timeout to use
        ' for the string.
        Return mParent.GetConnectionString_ConfigDB(siteID)
    End Function
    Public Function GetConnectionString(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As String Implements ICedarDB.GetConnectionString
        Return mParent.GetConnectionString_ConfigDB(siteID, overrideConnectTimeout)
    End Function
    Public Function GetNewReadOnlyConnection(ByVal siteID As String) As System.Data.IDbConnection Implements ICedarDB.GetNewReadOnlyConnection
        ' The Boolean given to the helper is the only difference between the read-only and
        ' read-write connections: False here, True in the two overloads below.
        Return ZZDatabaseMethods.GetNewConnection(GetConnectionString(siteID), False)
    End Function
    Public Function GetNewReadWriteConnection(ByVal siteID As String) As System.Data.IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        Return ZZDatabaseMethods.GetNewConnection(GetConnectionString(siteID), True)
    End Function
    ''' <summary>
    ''' Used by GetDBBackupStatus so the backup check can run with its own connect timeout.
    ''' </summary>
    Public Function GetNewReadWriteConnection(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As System.Data.IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        Return ZZDatabaseMethods.GetNewConnection(GetConnectionString(siteID, overrideConnectTimeout), True)
    End Function

    Public ReadOnly Property Parent() As DBILMain
        <System.Diagnostics.DebuggerStepThrough()> Get
            Return mParent
        End Get
    End Property

    Public ReadOnly Property LookupCache() As ConfigLookupCache
        <System.Diagnostics.DebuggerStepThrough()> Get
            Return mobjLookupCache
        End Get
    End Property


    ''' <summary>
    ''' Loads the IO device records of the site keyed by DeviceID. Column 0 holds the record's XML,
    ''' parsed by SetupInstanceUsingXValue, and column 1 its GUID. A row whose XML is rejected is
    ''' skipped silently; a row that throws, including a second record with a DeviceID already in
    ''' the dictionary (Dictionary.Add throws on duplicates), is reported and skipped while the loop
    ''' goes on. Nothing, not an empty dictionary, comes back when the command cannot run or reading
    ''' fails.
    ''' </summary>
    Public Function GetIOS6DeviceRecords(ByVal siteID As String) As System.Collections.Generic.IDictionary(Of Integer, ConfigIO6Device)

        Dim cn As System.Data.IDbConnection = Nothing
        Dim rs As System.Data.IDataReader = Nothing
        Dim record As ConfigIO6Device = Nothing

        Dim objCol As New Generic.Dictionary(Of Integer, ConfigIO6Device)

        Try

            Dim cmd As System.Data.IDbCommand

            ' The command is built while cn is still Nothing; the execute helper below is given
            ' the connection string as well. Whatever connection and reader it leaves in cn and rs
            ' are closed in Finally.
            cmd = GetSelectCommand(cn, siteID, "C6IODEVICE", ConfigTableEnum.ConfigTable, "DeviceID")
            If Not ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, rs) Then Return Nothing

            Do While rs.Read

                Try

                    ' Reset so that a failing constructor does not report the previous row's
                    ' DeviceID in the message below.
                    record = Nothing
                    record = New ConfigIO6Device(siteID, rs.GetGuidSafe(1))

                    If record.SetupInstanceUsingXValue(rs.GetStringSafe(0)) Then
                        objCol.Add(record.DeviceID, record)
                    End If

                Catch ex As Exception

                    ' When the constructor threw, record is Nothing and the ID shows as empty.
                    RaiseMessage(SeverityLevel.Error, "C6DBIL-0070", String.Format("Cannot load '{0}' record (ID='{1}')", "C6IODEVICE", If(record Is Nothing, Nothing, CObj(record.DeviceID))), ex)

                End Try

            Loop

            Return objCol

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0071", String.Format("Cannot load '{0}' records", "C6IODEVICE"), ex)
            Return Nothing

        Finally

            ' The reader is closed before its connection; both run on every exit path, including
            ' the early Return Nothing.
            If rs IsNot Nothing Then rs.Close()
            If cn IsNot Nothing Then cn.Close()

        End Try

    End Function

    ''' <summary>
    ''' Same flow as GetIOS6DeviceRecords for the channel class, keyed by ChannelID; a duplicate
    ''' ChannelID is reported and skipped the same way.
    ''' </summary>
    Public Function GetIOS6ChannelRecords(ByVal siteID As String) As System.Collections.Generic.IDictionary(Of Integer, ConfigIO6Channel)

        Dim cn As System.Data.IDbConnection = Nothing
        Dim rs As System.Data.IDataReader = Nothing
        Dim record As ConfigIO6Channel = Nothing

        Dim objCol As New Generic.Dictionary(Of Integer, ConfigIO6Channel)

        Try

            Dim cmd As System.Data.IDbCommand

            cmd = GetSelectCommand(cn, siteID, "C6IOCHANNEL", ConfigTableEnum.ConfigTable, "ChannelID")
            If Not ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, rs) Then Return Nothing

            Do While rs.Read

                Try

                    record = Nothing
                    record = New ConfigIO6Channel(siteID, rs.GetGuidSafe(1))

                    If record.SetupInstanceUsingXValue(rs.GetStringSafe(0)) Then
                        objCol.Add(record.ChannelID, record)
                    End If

                Catch ex As Exception

                    RaiseMessage(SeverityLevel.Error, "C6DBIL-0072", String.Format("Cannot load '{0}' record (ID='{1}')", "C6IOCHANNEL", If(record Is Nothing, Nothing, CObj(record.ChannelID))), ex)

                End Try

            Loop

            Return objCol

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0073", String.Format("Cannot load '{0}' records", "C6IOCHANNEL"), ex)
            Return Nothing

        Finally

            If rs IsNot Nothing Then rs.Close()
            If cn IsNot Nothing Then cn.Close()

        End Try

    End Function

    Public Function GetParameterDefRecords(ByVal siteID As String) As System.Collections.Generic.IDictionary(Of Integer, ConfigParamDef)
        Return GetParameterDefRecords(siteID, -1)
    End Function
    ''' <summary>
    ''' Loads parameter definitions keyed by PID, keeping only those whose ParamType equals
    ''' lngParameterType; any negative value keeps all of them. For example, with 3 only records
    ''' that parse with ParamType 3 are added, while -1, which the one-argument overload passes,
    ''' keeps every record that parses.
    ''' </summary>
    Public Function GetParameterDefRecords(ByVal siteID As String, ByVal lngParameterType As Integer) As System.Collections.Generic.IDictionary(Of Integer, ConfigParamDef)

        Dim cn As System.Data.IDbConnection = Nothing
        Dim cmd As System.Data.IDbCommand
        Dim rs As System.Data.IDataReader = Nothing
        Dim record As ConfigParamDef = Nothing

        Dim objCol As New Generic.Dictionary(Of Integer, ConfigParamDef)

        Try

            cmd = GetSelectCommand(cn, siteID, "C5PARAMETERDEF", ConfigTableEnum.ConfigTable, "PID")
            If Not ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, rs) Then Return Nothing

            Do While rs.Read

                Try

                    record = New ConfigParamDef(siteID, rs.GetGuidSafe(1))

                    If record.SetupInstanceUsingXValue(rs.GetStringSafe(0)) Then
                        If lngParameterType < 0 OrElse record.ParamType = lngParameterType Then
                            objCol.Add(record.PID, record)
                        End If
                    End If

                Catch ex As Exception

                    Dim strIDForError As String = Nothing
                    ' PIDToStr formats the PID for the message; without a record the ID is left
                    ' empty.
                    If record IsNot Nothing Then strIDForError = PIDToStr(record.PID)

                    RaiseMessage(SeverityLevel.Error, "C6DBIL-0074", String.Format("Cannot load '{0}' record (ID='{1}')", "C5PARAMETERDEF", strIDForError), ex)

                End Try

            Loop

            Return objCol

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0075", String.Format("Cannot load '{0}' records", "C5PARAMETERDEF"), ex)
            Return Nothing

        Finally

            If rs IsNot Nothing Then rs.Close()
            If cn IsNot Nothing Then cn.Close()

        End Try

    End Function

    ''' <summary>
    ''' Returns a list instead of a dictionary, so records stay in reader order and no key is
    ''' needed; an empty node name goes to the select, and row errors are reported by GUID.
    ''' </summary>
    Public Function GetNJEEMPRRecords(ByVal siteID As String) As System.Collections.Generic.IList(Of ConfigNJEEMPR)

        Dim cn As System.Data.IDbConnection = Nothing
        Dim rs As System.Data.IDataReader = Nothing
        Dim record As ConfigNJEEMPR = Nothing

        Dim objCol As New Generic.List(Of ConfigNJEEMPR)

        Try

            Dim cmd As System.Data.IDbCommand

            cmd = GetSelectCommand(cn, siteID, "NJEEMPR", ConfigTableEnum.ConfigTable, "")
            If Not ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, rs) Then Return Nothing

            Do While rs.Read

                Try

                    record = Nothing
                    record = New ConfigNJEEMPR(siteID, rs.GetGuidSafe(1))

                    If record.SetupInstanceUsingXValue(rs.GetStringSafe(0)) Then
                        objCol.Add(record)
                    End If

                Catch ex As Exception

                    RaiseMessage(SeverityLevel.Error, "C6DBIL-0166", String.Format("Cannot load '{0}' record (GUID='{1}')", "NJEEMPR", If(record Is Nothing, Nothing, CObj(record.RecordGUID))), ex)

                End Try

            Loop

            Return objCol

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0167", String.Format("Cannot load '{0}' records", "NJEEMPR"), ex)
            Return Nothing

        Finally

            If rs IsNot Nothing Then rs.Close()
            If cn IsNot Nothing Then cn.Close()

        End Try

    End Function


    ''' <summary>
    ''' Loads lookup items of one class for the site, keyed by ItemName, optionally narrowed to one
    ''' item by strItemName, which is sent as Nothing when omitted. The class prefix check only
    ''' reports; loading continues either way. The constructor gets the GUID, the site, then three
    ''' strings, in the same order GetLookupRecord uses for its fallback item.
    ''' </summary>
    Public Function GetLookupRecords(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, _
                                    ByVal strConfigClass As String, _
                                    Optional ByVal strItemName As String = Nothing) As System.Collections.Generic.IDictionary(Of String, ConfigLookupItem)

        Dim cn As System.Data.IDbConnection = Nothing
        Dim cmd As System.Data.IDbCommand
        Dim rs As System.Data.IDataReader = Nothing

        Dim record As ConfigLookupItem

        Dim objCol As New Generic.Dictionary(Of String, ConfigLookupItem)

        Try

            If Not strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0076", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            Dim strStoredProcedureName As String = "csp_GetUserConfigLookup3"
            ' Only ConfigTable selects the config procedure; any other table value falls to the
            ' user procedure.
            If lngTable = ConfigTableEnum.ConfigTable Then
                strStoredProcedureName = "csp_GetConfigLookup"
            End If

            mobjStatBuilder_GetLookupRecords.StartTiming(False)

            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProcedureName)
            With cmd
                ' Parameter sizes are fixed: site IDs up to 10 characters, class and item names up
                ' to 50.
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID)
                .AddNewParameter("@configClass", DbType.AnsiString, 50, strConfigClass)
                .AddNewParameter("@itemName", DbType.AnsiString, 50, strItemName)
            End With

            ' An execution failure returns Nothing with no message from this method.
            If Not ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, rs) Then Return Nothing

            Do While rs.Read

                ' Cleared first so a failing constructor does not name the previous row's item in
                ' the message.
                record = Nothing

                Try

                    record = New ConfigLookupItem(rs.GetGuidSafe(0), _
                                                  siteID, _
                                                  rs.GetStringSafe(1), _
                                                  rs.GetStringSafe(2), _
                                                  rs.GetStringSafe(3))

                    ' A repeated ItemName makes Add throw; that row is reported below and the
                    ' first one stays.
                    objCol.Add(record.ItemName, record)

                Catch ex As Exception

                    RaiseMessage(SeverityLevel.Error, "C6DBIL-0077", String.Format("Cannot load '{0}' record (ID='{1}')", strConfigClass, If(record Is Nothing, Nothing, record.ItemName)), ex)

                End Try

            Loop

            Return objCol

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0078", String.Format("Cannot load '{0}' records", strConfigClass), ex)
            Return Nothing

        Finally

            If rs IsNot Nothing Then rs.Close()
            If cn IsNot Nothing Then cn.Close()

            mobjStatBuilder_GetLookupRecords.StopTiming(False)

        End Try

    End Function


    ''' <summary>
    ''' Returns the XML fragments in column 0 of every row, joined with no separator, from the XML
    ''' variant of the config data procedure, which receives strKnownRootNodeName and picks the
    ''' rows. Empty or null fragments add nothing, so a class with no data gives an empty string,
    ''' while a failure gives Nothing.
    ''' </summary>
    Public Function GetConfigRecordsAsXml(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, _
                                      ByVal strConfigClass As String, _
                                      ByVal strKnownRootNodeName As String, _
                                      Optional ByVal blnIncludeXmlDeclaration As Boolean = False) As String

        Dim cn As System.Data.IDbConnection = Nothing
        Dim cmd As System.Data.IDbCommand
        Dim rs As System.Data.IDataReader = Nothing

        Dim record As Object = Nothing

        Dim objCol As New Generic.Dictionary(Of String, ConfigLookupItem)

        Try

            Dim strStoredProcedureName As String = "csp_GetUserConfigDataAsXml"
            If lngTable = ConfigTableEnum.ConfigTable Then
                strStoredProcedureName = "csp_GetConfigDataAsXml"
            End If

            mobjStatBuilder_GetLookupRecords.StartTiming(False)

            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProcedureName)
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID)
                .AddNewParameter("@configClass", DbType.AnsiString, 50, strConfigClass)
                .AddNewParameter("@knownRootNodeName", DbType.AnsiString, 50, strKnownRootNodeName)
            End With

            If Not ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, rs) Then
                ' Unlike the record loaders, this failure is reported before Nothing is returned.
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", String.Format("Cannot load '{0}' records", strConfigClass))
                Return Nothing
            End If

            Dim sb As New StringBuilder(4000)
            Do While rs.Read

                Try

                    Dim x As String = rs.GetStringSafe(0)

                    If Not String.IsNullOrEmpty(x) Then
                        ' The declaration is written once, just before the first non-empty
                        ' fragment. Example: rows '<a/>', '' and '<b/>' with the flag set give the
                        ' declaration, a line break, then '<a/><b/>'; with no non-empty rows no
                        ' declaration appears.
                        If blnIncludeXmlDeclaration AndAlso sb.Length = 0 Then
                            sb.AppendLine("<?xml version=""1.0""?>")
                        End If

                        sb.Append(x)
                    End If

                Catch ex As Exception
                    RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", "Cannot load xml", ex)
                End Try

            Loop

            Return sb.ToString

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", String.Format("Cannot load '{0}' records", strConfigClass), ex)
            Return Nothing

        Finally

            If rs IsNot Nothing Then rs.Close()
            If cn IsNot Nothing Then cn.Close()

            mobjStatBuilder_GetLookupRecords.StopTiming(False)

        End Try

    End Function

    ''' <summary>
    ''' Lookup counterpart of GetConfigRecordsAsXml with the same joining and declaration rule, but
    ''' it calls the lookup XML procedures, may narrow to one item, and reports a class without the
    ''' lookup prefix.
    ''' </summary>
    Public Function GetLookupRecordsAsXml(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, _
                                      ByVal strConfigClass As String, _
                                      Optional ByVal strItemName As String = Nothing, _
                                      Optional ByVal blnIncludeXmlDeclaration As Boolean = False) As String

        Dim cn As System.Data.IDbConnection = Nothing
        Dim cmd As System.Data.IDbCommand
        Dim rs As System.Data.IDataReader = Nothing

        Dim record As Object = Nothing

        Dim objCol As New Generic.Dictionary(Of String, ConfigLookupItem)

        Try

            If Not strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0076", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            Dim strStoredProcedureName As String = "csp_GetUserConfigLookup3AsXml"
            If lngTable = ConfigTableEnum.ConfigTable Then
                strStoredProcedureName = "csp_GetConfigLookupAsXml"
            End If

            mobjStatBuilder_GetLookupRecords.StartTiming(False)

            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProcedureName)
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID)
                .AddNewParameter("@configClass", DbType.AnsiString, 50, strConfigClass)
                .AddNewParameter("@itemName", DbType.AnsiString, 50, strItemName)
            End With

            If Not ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, rs) Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0143", String.Format("Cannot load '{0}' records", strConfigClass))
                Return Nothing
            End If

            Dim sb As New StringBuilder(4000)
            Do While rs.Read

                Try

                    Dim x As String = rs.GetStringSafe(0)

                    If Not String.IsNullOrEmpty(x) Then
                        If blnIncludeXmlDeclaration AndAlso sb.Length = 0 Then
                            sb.AppendLine("<?xml version=""1.0""?>")
                        End If

                        sb.Append(x)
                    End If

                Catch ex As Exception
                    RaiseMessage(SeverityLevel.Error, "C6DBIL-0142", "Cannot load xml", ex)
                End Try

            Loop

            Return sb.ToString

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0078", String.Format("Cannot load '{0}' records", strConfigClass), ex)
            Return Nothing

        Finally

            If rs IsNot Nothing Then rs.Close()
            If cn IsNot Nothing Then cn.Close()

            mobjStatBuilder_GetLookupRecords.StopTiming(False)

        End Try

    End Function


    ''' <summary>
    ''' Returns one lookup item, and Nothing only when an exception is caught here. When no row
    ''' matches, or GetLookupRecords failed and gave Nothing, a placeholder with no GUID, the item
    ''' name and strDefaultValue is returned, so a read failure looks the same as a missing item to
    ''' the caller.
    ''' </summary>
    Public Function GetLookupRecord(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, _
                                    ByVal strConfigClass As String, _
                                    ByVal strItemName As String, _
                                    Optional ByVal strDefaultValue As String = "") As ConfigLookupItem

        Dim record As ConfigLookupItem = Nothing

        Try

            If Not strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0079", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            Dim objCol As System.Collections.Generic.IDictionary(Of String, ConfigLookupItem)
            ' Passing strItemName narrows the query, so normally at most one row comes back.
            objCol = GetLookupRecords(siteID, lngTable, strConfigClass, strItemName)

            If objCol Is Nothing OrElse objCol.Count = 0 Then
            Else

                ' Takes whichever entry the dictionary enumerates first; the empty case went to
                ' the branch above, so Value is never read from an empty collection.
                record = objCol.FirstOrDefault.Value

                If objCol.Count > 1 Then
                    'There were multiple entries; the first one is used.
                    RaiseMessage(SeverityLevel.Error, "C6DBIL-0080", String.Format("Found multiple '{0}' records for '{1}'", strConfigClass, strItemName))
                End If

            End If

            If record Is Nothing Then
                record = New ConfigLookupItem(Nothing, siteID, strItemName, strDefaultValue, Nothing)
            End If

            Return record

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0081", String.Format("Cannot load '{0}' record", "C5LOOKUP"), ex)
            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Public entry for batch saves: clears the class's cache once up front, then runs the core
    ''' with cache checks on, so each single save of an item without a GUID clears it again in
    ''' SaveConfigRecord. A class without the lookup prefix is reported but still saved.
    ''' </summary>
    Public Function SaveUserConfigLookupItems(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, ByVal strConfigClass As String, ByVal items As System.Collections.Generic.ICollection(Of ConfigLookupItem)) As Boolean

        Try

            If Not strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0082", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            If mobjLookupCache IsNot Nothing Then
                mobjLookupCache.ClearCache(siteID, lngTable, strConfigClass, True)
            End If

            Return SaveUserConfigLookupItemsCore(siteID, lngTable, strConfigClass, items, True)

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6DBIL-0083", String.Format("Cannot save '{0}' config records", strConfigClass), ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Splits items into two paths. Items without a GUID are saved one by one through
    ''' SaveLookupRecordCore with overwrite on, and their results are combined with And, which,
    ''' unlike AndAlso, still saves each remaining item after a failure. Items with a GUID become
    ''' ConfigX elements of one XML fragment sent to a batch procedure. Example: item A without a
    ''' GUID and items B and C with GUIDs give one single save for A and one batch call with two
    ''' ConfigX elements; True comes back only if both succeed. Null or empty items return False.
    ''' </summary>
    Friend Function SaveUserConfigLookupItemsCore(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, ByVal strConfigClass As String, ByVal items As System.Collections.Generic.ICollection(Of ConfigLookupItem), ByVal blnCheckLookupCache As Boolean) As Boolean

        Dim blnResult As Boolean = True

        Dim strXItems As String

        Dim cn As System.Data.IDbConnection = Nothing

        Try

            If Not strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0084", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            If items Is Nothing OrElse items.Count = 0 Then
                Return False
            End If

            'Convert the items to XML
            Dim ms As New IO.MemoryStream
            ' The writer produces a fragment with no XML declaration; it is read back as a string
            ' once the stream is flushed and rewound.
            Dim sw As New IO.StreamWriter(ms)
            Dim xw As New XmlTextWriter(sw)

            For Each item As ConfigLookupItem In items

                If item.RecordGUID Is Nothing OrElse item.RecordGUID = Guid.Empty Then
                    'Save using a different function compatible with 5.xx style
                    blnResult = blnResult And SaveLookupRecordCore(lngTable, strConfigClass, item, True, blnCheckLookupCache)

                Else
                    'Save using a new function compatible with 6.xx style
                    ' 6.xx style will reference an existing lookup item by GUID

                    xw.WriteStartElement("ConfigX")

                    If item.RecordGUID IsNot Nothing AndAlso item.RecordGUID <> Guid.Empty Then
                        ' rid, cc and xvalue are the attribute names the batch procedure receives;
                        ' cc is left out for an empty class and xvalue for an item that gives no
                        ' XML.
                        xw.WriteAttributeString("rid", item.RecordGUID.ToString)
                    End If

                    If Not String.IsNullOrEmpty(strConfigClass) Then
                        xw.WriteAttributeString("cc", strConfigClass)
                    End If

                    Dim x As String
                    ' The item's own XML goes in as an attribute value, so the writer escapes its
                    ' markup instead of nesting it.
                    x = item.GetXml(False)
                    If Not String.IsNullOrEmpty(x) Then
                        xw.WriteAttributeString("xvalue", x)
                    End If

                    xw.WriteEndElement()

                End If

            Next

            ' Flushing pushes buffered text into the memory stream and rewinding lets the reader
            ' start at the beginning; without either the string read back would be empty or
            ' partial.
            sw.Flush()
            ms.Position = 0
            strXItems = New IO.StreamReader(ms).ReadToEnd()

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0085", String.Format("Cannot save '{0}' records; cannot build XML", strConfigClass), ex)
            Return False

        End Try

        ' An empty fragment means every item lacked a GUID and went through the single-item
        ' path above. The multi-row procedure is then skipped and their result is returned.
        If String.IsNullOrEmpty(strXItems) Then Return blnResult

        mobjStatBuilder_SaveUserConfigLookupItems.StartTiming(True)

        Try

            ' Same table rule as the lookup reads: only ConfigTable picks the config procedure.
            Dim strStoredProcedureName As String = "csp_UpdateUserConfigEntryMultiple"
            If lngTable = ConfigTableEnum.ConfigTable Then
                strStoredProcedureName = "csp_UpdateConfigEntryMultiple"
            End If

            ' The connection is opened only when there is batch XML to send.
            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0086", String.Format("Cannot save '{0}' records; Cannot open connection", strConfigClass))
                Return False
            End If

            Dim cmd As System.Data.IDbCommand

            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProcedureName)
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID)
                .AddNewParameter("@xNewData", DbType.Xml, strXItems)
            End With

            ' A failed procedure call is reported, and the method returns False once the
            ' connection is closed.
            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0087", String.Format("Cannot save '{0}' records; Cannot execute stored procedure", strConfigClass), ex)
                blnResult = False
            Finally
                ' The outer Finally closes cn again, which also covers an exception while the
                ' command is being built, before this inner block is reached.
                cn.Close()
            End Try

            Return blnResult

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0088", String.Format("Cannot save '{0}' records", strConfigClass), ex)
            Return False

        Finally

            mobjStatBuilder_SaveUserConfigLookupItems.StopTiming(False)

            If cn IsNot Nothing Then
                cn.Close()
            End If

        End Try

    End Function


    Public Function SaveLookupValue(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, ByVal strConfigClass As String, ByVal strItemName As String, ByVal strItemValue As String) As Boolean
        ' Shorthand for SaveLookupValue2 with no description and overwrite on.
        Return SaveLookupValue2(siteID, lngTable, strConfigClass, strItemName, strItemValue)
    End Function


    ''' <summary>
    ''' Sets one lookup item's value by name. Without a description it first reads the current item
    ''' so its GUID and other fields are kept and the save updates that row; with a description it
    ''' starts from a new item, and SaveConfigRecord then finds any existing row by item name.
    ''' blnOverwriteExistingValue goes on to the save procedure.
    ''' </summary>
    Public Function SaveLookupValue2(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, ByVal strConfigClass As String, ByVal strItemName As String, ByVal strItemValue As String, Optional ByVal strItemDescription As String = Nothing, Optional ByVal blnOverwriteExistingValue As Boolean = True) As Boolean

        Dim objRecord As ConfigLookupItem = Nothing

        Try

            If Not strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0089", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            If String.IsNullOrEmpty(strItemDescription) Then
                ' The marker string is passed as the default value, so the placeholder
                ' GetLookupRecord builds when nothing is stored carries it and can be told apart
                ' from a stored empty value.
                objRecord = GetLookupRecord(siteID, lngTable, strConfigClass, strItemName, "^%${51A01B0D-6FFE-DF11-AF3E-54554344520F}^%$")

                ' If GetLookupRecord caught an exception it returns Nothing and reading ItemValue
                ' throws; the catch below reports that and returns False.
                If String.CompareOrdinal(objRecord.ItemValue, "^%${51A01B0D-6FFE-DF11-AF3E-54554344520F}^%$") = 0 Then
                    ' there is nothing in the database.
                    objRecord = Nothing
                Else
                    ' only reset the description if the value has not been given.
                    If Not String.IsNullOrEmpty(strItemDescription) Then objRecord.ItemDescription = strItemDescription
                End If
            End If
            If objRecord Is Nothing Then
                ' Only the name is set here; the value is set just below for new and existing
                ' items alike.
                objRecord = New ConfigLookupItem(siteID)
                objRecord.ItemName = strItemName
            End If
            objRecord.ItemValue = strItemValue
            ' The description is set from the argument only when one is given.
            If Not String.IsNullOrEmpty(strItemDescription) Then objRecord.ItemDescription = strItemDescription

            Return SaveLookupRecord(lngTable, strConfigClass, objRecord, blnOverwriteExistingValue)

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6DBIL-0090", String.Format("Cannot save '{0}' record", strConfigClass), ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Saves one lookup item with cache clearing enabled; the batch path calls the core directly so
    ''' it can pass its own flag.
    ''' </summary>
    Public Function SaveLookupRecord(ByVal lngTable As ConfigTableEnum, ByVal strConfigClass As String, ByVal record As ConfigLookupItem, Optional ByVal blnOverwriteExistingValue As Boolean = True) As Boolean
        Return SaveLookupRecordCore(lngTable, strConfigClass, record, blnOverwriteExistingValue, True)
    End Function
    ''' <summary>
    ''' Maps a lookup item onto the generic save: the item name is the record ID, compared as a
    ''' string, and 'ItemName' is the XML node holding it. RecordGUID is passed ByRef; Visual Basic
    ''' copies the result back to a writable property after the call, so a GUID found or returned by
    ''' the save lands on the item. When an exception is caught the function reaches its end with no
    ''' Return and yields the default False.
    ''' </summary>
    Private Function SaveLookupRecordCore(ByVal lngTable As ConfigTableEnum, ByVal strConfigClass As String, ByVal record As ConfigLookupItem, ByVal blnOverwriteExistingValue As Boolean, ByVal blnCheckLookupCache As Boolean) As Boolean

        Try

            If Not strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0091", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            Return SaveConfigRecord(record.SiteID, lngTable, strConfigClass, record.RecordGUID, False, record.ItemName, "ItemName", record.GetXml(False), blnOverwriteExistingValue, blnCheckLookupCache)

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6DBIL-0092", "Cannot save C5LOOKUP records", ex)
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates one config record with the table's update procedure. When recordGuid is
    ''' Nothing or empty, FindGuidForExistingRecord looks for a row whose record ID node holds
    ''' strRecordID so the call updates that row. The GUID returned by the procedure is written back
    ''' through the ByRef argument. True comes back once the procedure has run, even when no usable
    ''' GUID came back; that case is only reported.
    ''' </summary>
    Private Function SaveConfigRecord(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, _
                               ByVal strConfigClass As String, _
                               ByRef recordGuid As Guid?, _
                               ByVal blnRecordIDIsInteger As Boolean, _
                               ByVal strRecordID As String, _
                               ByVal strXValueRecordIdNodeName As String, _
                               ByVal strXValue As String, _
                               ByVal blnOverwriteExistingValue As Boolean, _
                               ByVal blnCheckLookupCache As Boolean) As Boolean

        Dim cn As System.Data.IDbConnection = Nothing

        Try

            ' Cache clearing applies only to lookup classes and only when the caller asks for it.
            If blnCheckLookupCache AndAlso strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) Then
                If mobjLookupCache IsNot Nothing Then
                    mobjLookupCache.ClearCache(siteID, lngTable, strConfigClass, True)
                End If
            End If

            Dim strStoredProcedureName As String
            ' Here the table value is checked exactly: anything but the two known tables is
            ' rejected, while the read methods fall back to one of the two procedures.
            Select Case lngTable
                Case ConfigTableEnum.ConfigTable
                    strStoredProcedureName = "csp_UpdateConfigEntry"
                Case ConfigTableEnum.UserConfigTable
                    strStoredProcedureName = "csp_UpdateUserConfigEntry"
                Case Else
                    RaiseMessage(SeverityLevel.Error, "C6DBIL-0093", "Cannot insert or update config record; invalid table specified")
                    Return False
            End Select

            mobjStatBuilder_SaveConfigRecord.StartTiming(True)

            cn = GetNewReadWriteConnection(siteID)
            If cn Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0094", String.Format("Cannot save '{0}' record; Cannot open connection", strConfigClass))
                Return False
            End If

            If recordGuid Is Nothing OrElse recordGuid = Guid.Empty Then
                ' The lookup runs on this same connection before the update command is created.
                recordGuid = FindGuidForExistingRecord(cn, siteID, lngTable, strConfigClass, recordGuid, blnRecordIDIsInteger, strRecordID, strXValueRecordIdNodeName)
            End If

            Dim cmd As System.Data.IDbCommand
            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProcedureName)
            With cmd
                ' If no row matched, recordGuid is still Nothing or empty and is sent as it is;
                ' the procedure's scalar result then supplies the GUID.
                .AddNewParameter("@recordID", DbType.Guid, recordGuid)
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID)
                .AddNewParameter("@configClass", DbType.AnsiString, 50, strConfigClass)
                .AddNewParameter("@xValue", DbType.Xml, -1, strXValue)
                .AddNewParameter("@overwriteExistingValue", DbType.Boolean, blnOverwriteExistingValue)
            End With

            ' The first column of the first row is taken as the record's GUID. Nothing means no
            ' row came back; a DBNull or non-GUID value makes CType throw and is reported below.
            Dim newID As Object = cmd.ExecuteScalar()
            If newID Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0095", "Unexpected result while saving config record; GUID not returned")
            Else
                'Extract the returned value
                Try
                    recordGuid = CType(newID, System.Guid)
                Catch ex As Exception
                    RaiseMessage(SeverityLevel.Error, "C6DBIL-0096", "Unexpected result while saving config record; GUID not returned")
                End Try
            End If

            Return True

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6DBIL-0097", String.Format("Cannot save '{0}' record", strConfigClass), ex)
            Return False
        Finally

            mobjStatBuilder_SaveConfigRecord.StopTiming(False)
            If cn IsNot Nothing Then cn.Close()

        End Try
    End Function

    ''' <summary>
    ''' Returns the given GUID unchanged unless it is empty and both the record ID and the node
    ''' name are set. In that case the GUID comes from column 1 of the row whose record ID node
    ''' holds strRecordID, or stays as given when no row matches.
    ''' </summary>
    Private Function FindGuidForExistingRecord(ByVal cn As System.Data.IDbConnection, _
                                                ByVal siteID As String, _
                                                ByVal lngTable As ConfigTableEnum, _
                                                ByVal strConfigClass As String, _
                                                ByVal recordGUID As Guid?, _
                                                ByVal blnRecordIDIsInteger As Boolean, _
                                                ByVal strRecordID As String, _
                                                ByVal strXValueRecordIdNodeName As String) As Guid?

        Dim rs As System.Data.IDataReader = Nothing

        'See if this is an update to an existing record
        'Find the GUID of the existing record in the database
        If (recordGUID Is Nothing OrElse recordGUID = Guid.Empty) AndAlso _
         Not String.IsNullOrEmpty(strXValueRecordIdNodeName) AndAlso _
         Not String.IsNullOrEmpty(strRecordID) Then

            Dim cmd As System.Data.IDbCommand

            cmd = GetSelectCommandForRecordId(cn, siteID, strConfigClass, lngTable, _
                                              blnRecordIDIsInteger, strRecordID, strXValueRecordIdNodeName, False)

            If ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, GetConnectionString(siteID), cn, rs) Then

                ' The procedure returns every record of the class, so the one whose record ID
                ' node holds strRecordID is looked for.
                Do While rs.Read
                    ' Wrapping column 0 in an element lets XElement.Parse accept XML with several
                    ' top-level nodes, and Element finds the first direct child with the node
                    ' name. Example: '<ItemName>Color</ItemName>' becomes
                    ' '<r><ItemName>Color</ItemName></r>', whose value 'Color' matches strRecordID
                    ' 'color' because case is ignored. A null column gives '<r></r>' with no
                    ' match, and malformed XML throws to the caller's catch.
                    Dim idNode As XElement = XElement.Parse("<r>" & rs.GetStringSafe(0) & "</r>").Element(strXValueRecordIdNodeName)
                    If idNode IsNot Nothing AndAlso String.Equals(idNode.Value, strRecordID, StringComparison.OrdinalIgnoreCase) Then
                        ' Column 1 holds the row's GUID; the first matching row wins.
                        recordGUID = rs.GetGuidSafe(1)
                        Exit Do
                    End If
                Loop

                rs.Close()
                rs = Nothing

            End If

        End If

        Return recordGUID

    End Function

    ''' <summary>
    ''' Shorthand the record loaders use to fetch the records of a class.
    ''' </summary>
    Private Function GetSelectCommand(ByVal cn As System.Data.IDbConnection, ByVal siteID As String, ByVal strConfigClass As String, ByVal lngTable As ConfigTableEnum, ByVal strXValueRecordIdNodeName As String) As System.Data.IDbCommand
        Return GetSelectCommandForRecordId(cn, siteID, strConfigClass, lngTable, True, Nothing, strXValueRecordIdNodeName, True)
    End Function
    Private Function GetSelectCommandForRecordId(ByVal cn As System.Data.IDbConnection, _
                                                ByVal siteID As String, _
                                                ByVal strConfigClass As String, _
                                                ByVal lngTable As ConfigTableEnum, _
                                                ByVal blnRecordIDIsInteger As Boolean, _
                                                ByVal strRecordID As String, _
                                                ByVal strXValueRecordIdNodeName As String, _
                                                ByVal blnOrderByRecordID As Boolean) As System.Data.IDbCommand

        Dim cmd As System.Data.IDbCommand = Nothing

        Try

            Dim strStoredProcedureName As String = "csp_GetConfigData"
            If lngTable = ConfigTableEnum.UserConfigTable Then
                strStoredProcedureName = "csp_GetUserConfigData"
            End If

            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProcedureName)
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID)
                .AddNewParameter("@configClass", DbType.AnsiString, 50, strConfigClass)
                .AddNewParameter("@knownRootNodeName", DbType.AnsiString, 50, strXValueRecordIdNodeName)
            End With

            Return cmd

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0098", String.Format("Cannot create Command instance to load '{0}' records", strConfigClass), ex)
            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns a status object instead of throwing: a failed connection, a failed procedure call
    ''' and any exception each set their own error state, and otherwise the state is loaded from the
    ''' reader.
    ''' </summary>
    Public Function GetDBBackupStatus(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As DbBackupStatusSingle

        Dim blnResult As Boolean = True
        Dim cn As System.Data.IDbConnection = Nothing
        Dim rs As System.Data.IDataReader = Nothing
        Dim record As New DbBackupStatusSingle()

        Try

            cn = GetNewReadWriteConnection(siteID, overrideConnectTimeout)
            If cn Is Nothing Then
                RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", "Cannot get database backup status; Cannot open connection")
                record.SetBackupState(DbBackupStateEnum.ErrorConnectingToDB, Nothing)
                Return record
            End If

            Dim cmd As System.Data.IDbCommand
            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_GetDBBackupStatus")
            ' This overload runs on the connection opened above, so the timeout override applies
            ' to the call.
            blnResult = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, cn, rs)
            If Not blnResult Then
                record.SetBackupState(DbBackupStateEnum.ErrorCallingStoredProc, Nothing)
            Else
                record.LoadObjectFromCurrentRecord(rs)
            End If

            Return record

        Catch ex As Exception

            RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", "Cannot get database backup status", ex)
            record.SetBackupState(DbBackupStateEnum.ErrorOther, Nothing)
            Return record

        Finally

            If rs IsNot Nothing Then rs.Close()
            If cn IsNot Nothing Then cn.Close()

        End Try

    End Function


#Region "IDisposable Support"
    ''' <summary>
    ''' Records that Dispose has run; the class holds no connection between calls, since each method
    ''' closes its own in a Finally block, so nothing else is released.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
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
        ' No finalizer is declared in this class, so this call matters only for a derived class
        ' that adds one.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
