Option Explicit On
Option Strict On

Imports System.IO
Imports System.Text
Imports Lantarel.C6.Messages

''' <summary>
''' Reads and writes the configuration database through stored procedures. Each call opens its
''' own connection and closes it in Finally. Errors are raised through MessageRaising rather
''' than thrown, so callers see Nothing or False instead of exceptions.
''' </summary>
Public Class CedarDBConfig

    Implements ICedarDB
    Implements IDisposable

#Region "Variables"

    ''' <summary>
    ''' Main parent instance
    ''' </summary>
    Protected mParent As DBILMain


    ''' <summary>
    ''' Instance used for caching lookup
    ''' </summary>
    Private mobjLookupCache As ConfigLookupCache

    ''' <summary>
    ''' Stat builders
    ''' </summary>
    Private mobjStatBuilder_GetLookupRecords As New StatisticBuilder
    ''' <summary>
    ''' The GetLookupRecords builder is shared by GetLookupRecords, GetConfigRecordsAsXml and
    ''' GetLookupRecordsAsXml, so its figures combine all three.
    ''' </summary>
    Private mobjStatBuilder_SaveUserConfigLookupItems As New StatisticBuilder
    Private mobjStatBuilder_SaveConfigRecord As New StatisticBuilder

#End Region

#Region "Properties"

    ''' <summary>
    ''' Internal use constructor
    ''' </summary>
    ''' <param name="parent">Main instance</param>
    Friend Sub New(ByVal parent As DBILMain)
        mParent = parent
    End Sub


    ''' <summary>
    ''' Returns database description for the current DB
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property DBDescription As String Implements ICedarDB.DBDescription
        <DebuggerStepThrough()> Get
            Return "ConfigDB"
        End Get
    End Property


    ''' <summary>
    ''' Return the connection string for this database
    ''' </summary>
    ''' <remarks>Returns the connection string for this database, based on SiteID
    ''' </remarks>
    Public Function GetConnectionString(ByVal siteID As String) As String Implements ICedarDB.GetConnectionString
        Return mParent.GetConnectionString_ConfigDB(siteID)
    End Function
    Public Function GetConnectionString(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As String Implements ICedarDB.GetConnectionString
        Return mParent.GetConnectionString_ConfigDB(siteID, overrideConnectTimeout)
    End Function

    ''' <summary>
    ''' Returns a new connection to the database
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetNewReadOnlyConnection(ByVal siteID As String) As IDbConnection Implements ICedarDB.GetNewReadOnlyConnection
        ' False requests a read-only connection and True a read-write one.
        Return ZZDatabaseMethods.GetNewConnection(GetConnectionString(siteID), False)
    End Function

    ''' <summary>
    ''' Returns a new connection to the database
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetNewReadWriteConnection(ByVal siteID As String) As IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        Return ZZDatabaseMethods.GetNewConnection(GetConnectionString(siteID), True)
    End Function
    Public Function GetNewReadWriteConnection(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As IDbConnection Implements ICedarDB.GetNewReadWriteConnection
        Return ZZDatabaseMethods.GetNewConnection(GetConnectionString(siteID, overrideConnectTimeout), True)
    End Function

    ''' <summary>Returns the main parent DBIL instance</summary>
    Public ReadOnly Property Parent As DBILMain
        <DebuggerStepThrough()> Get
            Return mParent
        End Get
    End Property


    ''' <summary>
    ''' Returns LookupCache instance
    ''' </summary>
    Public ReadOnly Property LookupCache As ConfigLookupCache
        <DebuggerStepThrough()> Get
            ' Every use in this class checks the cache for Nothing first.
            Return mobjLookupCache
        End Get
    End Property
#End Region

#Region "C6IODEVICE Methods"

    ''' <summary>
    ''' Returns dictionary of all C6IODEVICE records
    ''' </summary>
    Public Function GetIOS6DeviceRecords(ByVal siteID As String) As IDictionary(Of Integer, ConfigIO6Device)

        'Initialize
        Dim cn As IDbConnection = Nothing
        Dim cmd As IDbCommand
        Dim gotData As Boolean
        Dim rsData As IDataReader = Nothing
        Dim ioDevice As ConfigIO6Device = Nothing
        ' Keyed by DeviceID. A repeated ID makes Add throw; that row is reported and the first
        ' row is kept. Rows whose xValue fails to set up are skipped without a message.
        Dim outputList As New Dictionary(Of Integer, ConfigIO6Device)

        ' Column 0 holds the xValue text and column 1 the record GUID. No data returns
        ' Nothing, not an empty dictionary.
        Try

            'Build the command
            cmd = Me.GetSelectCommand(cn, siteID, "C6IODEVICE", ConfigTableEnum.ConfigTable, "DeviceID")

            'Load records
            gotData = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, rsData, CommandBehavior.Default)

            'Handle no data
            If (gotData = False) Then Return Nothing

            'Read the data
            While rsData.Read()

                'Get the instance and load it
                Try

                    'Get the instance
                    ioDevice = Nothing
                    ioDevice = New ConfigIO6Device(siteID, rsData.GetGuidSafe(1))

                    'Reload the instance
                    If (ioDevice.SetupInstanceUsingXValue(rsData.GetStringSafe(0)) = True) Then

                        'Add to the output
                        outputList.Add(ioDevice.DeviceID, ioDevice)

                    End If

                Catch ex As Exception
                    ' This per-row catch reports one bad row and continues with the rest.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0070", String.Format("Cannot load '{0}' record (ID='{1}')", "C6IODEVICE", If(ioDevice Is Nothing, Nothing, CObj(ioDevice.DeviceID))), ex)
                End Try

            End While

            'Return value
            Return outputList

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0071", String.Format("Cannot load '{0}' records", "C6IODEVICE"), ex)
            Return Nothing
        Finally
            If (rsData Is Nothing = False) Then rsData.Close()
            If (cn Is Nothing = False) Then cn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns dictionary of all C6IOCHANNEL records
    ''' </summary>
    Public Function GetIOS6ChannelRecords(ByVal siteID As String) As IDictionary(Of Integer, ConfigIO6Channel)

        'Initialize
        Dim cn As IDbConnection = Nothing
        Dim cmd As IDbCommand
        Dim gotData As Boolean
        Dim rsData As IDataReader = Nothing
        Dim ioChannel As ConfigIO6Channel = Nothing
        ' Keyed by ChannelID. A repeated ID makes Add throw; that row is reported and the
        ' first row is kept.
        Dim outputList As New Dictionary(Of Integer, ConfigIO6Channel)

        ' Column 0 holds the xValue text and column 1 the record GUID. No data returns
        ' Nothing, not an empty dictionary.
        Try

            'Build the command
            cmd = Me.GetSelectCommand(cn, siteID, "C6IOCHANNEL", ConfigTableEnum.ConfigTable, "ChannelID")

            'Load records
            gotData = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, rsData, CommandBehavior.Default)

            'Handle no data
            If (gotData = False) Then Return Nothing

            'Read the data
            While rsData.Read()

                'Get the instance and load it
                Try

                    'Get the instance
                    ioChannel = Nothing
                    ioChannel = New ConfigIO6Channel(siteID, rsData.GetGuidSafe(1))

                    'Reload the instance
                    If (ioChannel.SetupInstanceUsingXValue(rsData.GetStringSafe(0)) = True) Then

                        'Add to the output
                        outputList.Add(ioChannel.ChannelID, ioChannel)

                    End If

                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0072", String.Format("Cannot load '{0}' record (ID='{1}')", "C6IOCHANNEL", If(ioChannel Is Nothing, Nothing, CObj(ioChannel.ChannelID))), ex)
                End Try

            End While

            'Return value
            Return outputList

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0073", String.Format("Cannot load '{0}' records", "C6IOCHANNEL"), ex)
            Return Nothing
        Finally
            If (rsData Is Nothing = False) Then rsData.Close()
            If (cn Is Nothing = False) Then cn.Close()
        End Try

    End Function

#End Region

#Region "C5PARAMETERDEF Methods"

    ''' <summary>
    ''' Returns dictionary of all parameter definitions
    ''' </summary>
    Public Function GetParameterDefRecords(ByVal siteID As String) As IDictionary(Of Integer, ConfigParamDef)

        ' -1 disables the type filter. Any negative value does the same, since the check is `<
        ' 0`.
        Return Me.GetParameterDefRecords(siteID, -1)

    End Function

    ''' <summary>
    ''' Returns dictionary of all parameter definitions belonging
    ''' to the supplied parameter type
    ''' </summary>
    Public Function GetParameterDefRecords(ByVal siteID As String, ByVal lngParameterType As Integer) As IDictionary(Of Integer, ConfigParamDef)

        'Initialize
        Dim cn As IDbConnection = Nothing
        Dim cmd As IDbCommand
        Dim gotData As Boolean
        Dim rsData As IDataReader = Nothing
        Dim pDef As ConfigParamDef = Nothing
        ' Keyed by PID. A repeated PID makes Add throw; that row is reported and the first row
        ' is kept.
        Dim outputList As New Dictionary(Of Integer, ConfigParamDef)

        Try

            'Build the command
            cmd = Me.GetSelectCommand(cn, siteID, "C5PARAMETERDEF", ConfigTableEnum.ConfigTable, "PID")

            'Load records
            gotData = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, rsData, CommandBehavior.Default)

            'Handle no data
            If (gotData = False) Then Return Nothing

            'Read the data
            While rsData.Read()

                'Get the pDef instance and load it
                Try

                    'Get the instance
                    pDef = New ConfigParamDef(siteID, rsData.GetGuidSafe(1))

                    'Reload the instance
                    If (pDef.SetupInstanceUsingXValue(rsData.GetStringSafe(0)) = True) Then

                        'Add to the output
                        If (lngParameterType < 0 OrElse pDef.ParamType = lngParameterType) Then
                            ' Filtering happens after loading, so every definition row is read
                            ' and parsed, even those of other types.
                            outputList.Add(pDef.PID, pDef)
                        End If

                    End If

                Catch ex As Exception
                    ' This guard lets the report itself avoid throwing when no definition
                    ' instance exists yet.
                    Dim strPID As String = Nothing
                    If (pDef IsNot Nothing) Then strPID = ZZPidMethods.PIDToStr(pDef.PID)
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0074", String.Format("Cannot load '{0}' record (ID='{1}')", "C5PARAMETERDEF", strPID), ex)
                End Try

            End While

            'Return value
            Return outputList

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0075", String.Format("Cannot load '{0}' records", "C5PARAMETERDEF"), ex)
            Return Nothing
        Finally
            If (rsData Is Nothing = False) Then rsData.Close()
            If (cn Is Nothing = False) Then cn.Close()
        End Try

    End Function

#End Region

#Region "NJEEMPR Methods"

    ''' <summary>
    ''' A list keeps every row in reader order, so records are not deduplicated. No data returns
    ''' Nothing, not an empty list.
    ''' </summary>
    Public Function GetNJEEMPRRecords(ByVal siteID As String) As IList(Of ConfigNJEEMPR)

        Dim cn As IDbConnection = Nothing
        Dim cmd As IDbCommand
        Dim gotData As Boolean
        Dim rsData As IDataReader = Nothing
        Dim confNJEEMPR As ConfigNJEEMPR = Nothing
        Dim outputList As New List(Of ConfigNJEEMPR)

        Try
            ' An empty node name is passed because these records are not looked up by a known
            ' root node.
            cmd = Me.GetSelectCommand(cn, siteID, "NJEEMPR", ConfigTableEnum.ConfigTable, "")
            gotData = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, rsData, CommandBehavior.Default)

            'Handle no data
            If (gotData = False) Then Return Nothing

            'Read the data
            While rsData.Read()

                'Get the instance and load it
                Try

                    'Get the instance
                    confNJEEMPR = Nothing
                    confNJEEMPR = New ConfigNJEEMPR(siteID, rsData.GetGuidSafe(1))

                    'Reload the instance
                    If (confNJEEMPR.SetupInstanceUsingXValue(rsData.GetStringSafe(0)) = True) Then

                        'Add to the output                            
                        outputList.Add(confNJEEMPR)

                    End If

                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0166", String.Format("Cannot load '{0}' record (GUID='{1}')", "NJEEMPR", If(confNJEEMPR Is Nothing, Nothing, CObj(confNJEEMPR.RecordGUID))), ex)
                End Try

            End While

            'Return value
            Return outputList

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0167", String.Format("Cannot load '{0}' records", "NJEEMPR"), ex)
            Return Nothing
        Finally
            If (rsData Is Nothing = False) Then rsData.Close()
            If (cn Is Nothing = False) Then cn.Close()
        End Try

    End Function

#End Region

#Region "C5LOOKUP Methods"

    ''' <summary>
    ''' Get the '*Lookup*' config records for the supplied configClass, as a dictionary, keyed by item
    ''' </summary>
    Public Function GetLookupRecords(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, ByVal strConfigClass As String, Optional ByVal strItemName As String = Nothing) As IDictionary(Of String, ConfigLookupItem)


        'Initialize
        Dim cn As IDbConnection = Nothing
        Dim cmd As IDbCommand
        Dim gotData As Boolean
        Dim rsData As IDataReader = Nothing
        Dim rcd As ConfigLookupItem
        Dim outputList As New Dictionary(Of String, ConfigLookupItem)

        ' A class without the C5LOOKUP prefix is reported but still queried.
        Try

            'Validate
            If strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) = False Then
                'Don't throw an exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0076", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            'Initial
            Dim strStoredProcedure As String = "csp_GetUserConfigLookup3"
            ' Any table value other than ConfigTable uses the UserConfig procedure.
            If lngTable = ConfigTableEnum.ConfigTable Then strStoredProcedure = "csp_GetConfigLookup"

            'Start timing
            Me.mobjStatBuilder_GetLookupRecords.StartTiming(False)

            'Build the command
            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProcedure)
            With cmd
                ' Parameter lengths are 10 for the site and 50 for the class and item name.
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@configClass", DbType.AnsiString, 50, strConfigClass, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                ' A Nothing or empty item name is sent under the empty-to-null option, so all
                ' items of the class are requested.
                .AddNewParameter("@itemName", DbType.AnsiString, 50, strItemName, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
            End With

            'Load records
            gotData = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, rsData, CommandBehavior.Default)

            'Handle no data
            If (gotData = False) Then Return Nothing

            'Read the data
            While rsData.Read()

                'Get the instance and load it
                rcd = Nothing
                ' Column 0 is the GUID, column 1 the item name and column 2 the value. This
                ' matches the constructor order GetLookupRecord uses with (Nothing, siteID,
                ' name, default value, Nothing).
                Try

                    'Create instance
                    rcd = New ConfigLookupItem(rsData.GetGuidSafe(0), siteID, rsData.GetStringSafe(1), rsData.GetStringSafe(2), rsData.GetStringSafe(3))

                    'Add to the output
                    outputList.Add(rcd.ItemName, rcd)

                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0077", String.Format("Cannot load '{0}' record (ID='{1}')", strConfigClass, If(rcd Is Nothing, Nothing, rcd.ItemName)), ex)
                End Try

            End While

            'Return value
            Return outputList

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0078", String.Format("Cannot load '{0}' records", strConfigClass), ex)
            Return Nothing
        Finally
            If (rsData Is Nothing = False) Then rsData.Close()
            ' Timing stops in Finally, so every exit after StartTiming is recorded, including
            ' the no-data return.
            If (cn Is Nothing = False) Then cn.Close()

            'Finish timing
            Me.mobjStatBuilder_GetLookupRecords.StopTiming(False)

        End Try

    End Function


    ''' <summary>
    ''' Concatenates the XML text in column 0 of every row without adding a root element. No
    ''' data is reported and returns Nothing, while rows that are all empty give an empty
    ''' string. The class name is not checked for the C5LOOKUP prefix here.
    ''' </summary>
    Public Function GetConfigRecordsAsXml(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, _
                                          ByVal strConfigClass As String, _
                                          ByVal strKnownRootNodeName As String, _
                                          Optional ByVal blnIncludeXmlDeclaration As Boolean = False) As String

        'No cache - use stored proc

        'Initialize
        Dim cn As IDbConnection = Nothing
        Dim cmd As IDbCommand
        Dim gotData As Boolean
        Dim rsData As IDataReader = Nothing
        Dim rcd As Object = Nothing
        Dim outputList As New Dictionary(Of String, ConfigLookupItem)
        Dim strStoredProc As String
        ' 4000 is only the starting capacity; the builder grows as needed.
        Dim sbOutput As New StringBuilder(4000)

        Try

            'Use the stored procedure that suits the requesting table
            strStoredProc = "csp_GetUserConfigDataAsXml"
            If lngTable = ConfigTableEnum.ConfigTable Then strStoredProc = "csp_GetConfigDataAsXml"

            'Start timing
            Me.mobjStatBuilder_GetLookupRecords.StartTiming(False)

            'Build the command
            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProc)
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@configClass", DbType.AnsiString, 50, strConfigClass, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@knownRootNodeName", DbType.AnsiString, 50, strKnownRootNodeName, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
            End With

            'Load records
            gotData = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, rsData, CommandBehavior.Default)

            'Handle no data
            If (gotData = False) Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", String.Format("Cannot load '{0}' records", strConfigClass))
                Return Nothing
            End If

            'This query should return a single column, 'itemValue', containing XML data
            While rsData.Read()

                Try
                    'Append the raw XML
                    Dim strXml As String = rsData.GetStringSafe(0)
                    ' Empty rows are skipped. Because of that, the optional declaration is
                    ' written once, only before the first non-empty fragment.
                    If String.IsNullOrEmpty(strXml) = False Then
                        'Add a declaration and the XML if necessary
                        If blnIncludeXmlDeclaration AndAlso sbOutput.Length = 0 Then sbOutput.AppendLine("<?xml version=""1.0""?>")
                        'Add the XML
                        sbOutput.Append(strXml)
                    End If

                Catch ex As Exception
                    'SQL returns a separate row for each element, so most results will come back as empty string
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", "Cannot load xml", ex)
                End Try

            End While

            'Return value
            Return sbOutput.ToString

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", String.Format("Cannot load '{0}' records", strConfigClass), ex)
            Return Nothing
        Finally
            If (rsData Is Nothing = False) Then rsData.Close()
            If (cn Is Nothing = False) Then cn.Close()

            'Finish timing
            Me.mobjStatBuilder_GetLookupRecords.StopTiming(False)

        End Try

    End Function


    ''' <summary>
    ''' Get the '*Lookup*' config records as xml for the supplied configClass
    ''' - Param: strItemName - if supplied, only the supplied item is fetched, which uses more processing time and returns a single record
    ''' </summary>
    Public Function GetLookupRecordsAsXml(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, ByVal strConfigClass As String, Optional ByVal strItemName As String = Nothing, Optional ByVal blnIncludeXmlDeclaration As Boolean = False) As String

        'No cache - use stored proc

        'Initialize
        Dim cn As IDbConnection = Nothing
        ' Same concatenation as GetConfigRecordsAsXml, but filtered by item name instead of a
        ' known root node.
        Dim cmd As IDbCommand
        Dim gotData As Boolean
        Dim rsData As IDataReader = Nothing
        Dim rcd As Object = Nothing
        Dim outputList As New Dictionary(Of String, ConfigLookupItem)
        Dim strStoredProc As String
        Dim sbOutput As New StringBuilder(4000)

        Try

            'Validate
            If strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) = False Then
                'Don't throw an exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0076", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            'Use the stored procedure that suits the requesting table
            strStoredProc = "csp_GetUserConfigLookup3AsXml"
            If lngTable = ConfigTableEnum.ConfigTable Then strStoredProc = "csp_GetConfigLookupAsXml"

            'Start timing
            Me.mobjStatBuilder_GetLookupRecords.StartTiming(False)

            'Build the command
            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProc)
            With cmd
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@configClass", DbType.AnsiString, 50, strConfigClass, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@itemName", DbType.AnsiString, 50, strItemName, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
            End With

            'Load records
            gotData = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, rsData, CommandBehavior.Default)

            'Handle no data
            If (gotData = False) Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0143", String.Format("Cannot load '{0}' records", strConfigClass))
                Return Nothing
            End If

            'This query should return a single column, 'itemValue', containing XML data
            While rsData.Read()

                Try
                    'Append the raw XML
                    Dim strXml As String = rsData.GetStringSafe(0)
                    ' Empty rows are skipped. Because of that, the optional declaration is
                    ' written once, only before the first non-empty fragment.
                    If String.IsNullOrEmpty(strXml) = False Then
                        'Add a declaration and the XML if necessary
                        If blnIncludeXmlDeclaration AndAlso sbOutput.Length = 0 Then sbOutput.AppendLine("<?xml version=""1.0""?>")
                        'Add the XML
                        sbOutput.Append(strXml)
                    End If

                Catch ex As Exception
                    'SQL returns a separate row for each element, so most results will come back as empty string
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0142", "Cannot load xml", ex)
                End Try

            End While

            'Return value
            Return sbOutput.ToString

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0078", String.Format("Cannot load '{0}' records", strConfigClass), ex)
            Return Nothing
        Finally
            If (rsData Is Nothing = False) Then rsData.Close()
            If (cn Is Nothing = False) Then cn.Close()

            'Finish timing
            Me.mobjStatBuilder_GetLookupRecords.StopTiming(False)
        End Try

    End Function


    ''' <summary>
    ''' Get a Lookup record
    ''' </summary>
    Public Function GetLookupRecord(ByVal siteID As String, _
                                    ByVal lngTable As ConfigTableEnum, _
                                    ByVal strConfigClass As String, _
                                    ByVal strItemName As String, _
                                    Optional ByVal strDefaultValue As String = "" _
                                    ) As ConfigLookupItem

        'Initialize
        Dim myItem As ConfigLookupItem = Nothing

        Try

            'Validate
            If strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) = False Then
                'Don't throw an exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0079", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            'Find the record
            Dim foundItems As IDictionary(Of String, ConfigLookupItem) = Me.GetLookupRecords(siteID, lngTable, strConfigClass, strItemName)
            ' A Nothing or empty result falls through to the placeholder below, so this method
            ' returns Nothing only on an exception.
            If (foundItems Is Nothing = False AndAlso foundItems.Count <> 0) Then

                'Return the item
                myItem = foundItems.FirstOrDefault().Value
                ' FirstOrDefault on a dictionary gives no defined choice when several items
                ' match. One of them is returned and the duplicate is reported.
                If (foundItems.Count > 1) Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0080", String.Format("Found multiple '{0}' records for '{1}'", strConfigClass, strItemName))
                End If

            End If

            'Create an empty instance if nothing found
            If (myItem Is Nothing) Then
                ' The placeholder has no GUID, so saving it goes through the name-matching
                ' path in SaveConfigRecord. Callers can only tell "not found" from "found with
                ' the default value" by the missing RecordGUID.
                myItem = New ConfigLookupItem(Nothing, siteID, strItemName, strDefaultValue, Nothing)
            End If

            'Return the instance
            Return myItem

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0081", String.Format("Cannot load '{0}' record", "C5LOOKUP"), ex)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Update multiple C5LOOKUP records for config class configClass in the UserConfig or Config table, in accordance with the items collection
    ''' Items may be identified via recordID, or relevant attributes
    ''' A new GUID will be generated for items where recordID is not set, or does not correspond to an existing record
    ''' (other existing items of the same configClass may have those attributes)
    ''' </summary>
    Public Function SaveUserConfigLookupItems(ByVal siteID As String, ByVal lngTable As ConfigTableEnum, ByVal strConfigClass As String, ByVal items As ICollection(Of ConfigLookupItem)) As Boolean

        ' The cache is cleared before the save runs, so cached entries for the class are
        ' dropped even if the save then fails.
        Try

            'Validate
            If strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) = False Then
                'Don't throw an exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0082", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            'Clear the cache as someone has changed something
            If (Me.mobjLookupCache Is Nothing = False) Then Me.mobjLookupCache.ClearCache(siteID, lngTable, strConfigClass, True)

            'Create the record and save it out
            Return Me.SaveUserConfigLookupItemsCore(siteID, lngTable, strConfigClass, items, True)

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0083", String.Format("Cannot save '{0}' config records", strConfigClass), ex)
            ' Nothing converts to False in a Boolean function.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Update multiple records - see public method for details
    ''' </summary>
    Friend Function SaveUserConfigLookupItemsCore(ByVal siteID As String,
        ByVal lngTable As ConfigTableEnum,
        ByVal strConfigClass As String,
        ByVal items As ICollection(Of ConfigLookupItem),
        ByVal blnCheckLookupCache As Boolean
        ) As Boolean


        'Initialize
        Dim blnOk As Boolean = True
        ' blnOk collects the per-item results of the GUID-less saves.
        Dim strXml As String
        Dim cn As IDbConnection = Nothing

        Try

            'Validate
            If strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) = False Then
                'Don't throw an exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0084", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            'Nothing?
            If (items Is Nothing OrElse items.Count = 0) Then Return False

            'Build the Xml data
            Dim s As MemoryStream = New MemoryStream()
            ' No start document is written, so the result is a run of sibling ConfigX elements
            ' with no declaration and no shared root.
            Dim w As StreamWriter = New StreamWriter(s)
            Dim xw As New Xml.XmlTextWriter(w)

            'Process each item
            For Each myItem As ConfigLookupItem In items

                ' Items without a GUID are saved one at a time, each on its own connection
                ' with overwrite on. Items with a GUID are batched into one XML document for a
                ' single procedure call. `And` rather than AndAlso keeps saving the remaining
                ' items after one fails.
                If myItem.RecordGUID Is Nothing OrElse myItem.RecordGUID = Guid.Empty Then

                    'Let SaveConfigRecord handle this
                    blnOk = blnOk And SaveLookupRecordCore(lngTable, strConfigClass, myItem, True, blnCheckLookupCache)

                Else

                    'Create XML
                    xw.WriteStartElement("ConfigX")

                    'Add the recordID attribute with the GUID value of this config record
                    If (myItem.RecordGUID Is Nothing = False AndAlso myItem.RecordGUID <> Guid.Empty) Then xw.WriteAttributeString("rid", myItem.RecordGUID.ToString())
                    'Add to the config class attribute (this may not be literal either)
                    If (String.IsNullOrEmpty(strConfigClass) = False) Then xw.WriteAttributeString("cc", strConfigClass)


                    'Add the xValue (this means that all the links, attributes, etc. will be carried through)

                    'Get the record to output it's XML
                    strXml = myItem.GetXml(False)
                    ' WriteAttributeString escapes the item XML, so the procedure receives it
                    ' as attribute text, not as child nodes. An empty item XML omits the
                    ' attribute. The names ConfigX, rid, cc and xvalue must match what the
                    ' update procedure parses.
                    If String.IsNullOrEmpty(strXml) = False Then xw.WriteAttributeString("xvalue", strXml)

                    'Write it out
                    xw.WriteEndElement()

                End If

            Next

            'Prepare the XML
            w.Flush()

            'This will convert to a string
            s.Position = 0
            ' The StreamWriter is flushed before the stream is rewound; without that the
            ' reader sees a short or empty stream. When every item lacked a GUID, the string
            ' is empty and the batch call below is skipped.
            strXml = (New StreamReader(s)).ReadToEnd()

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0085", String.Format("Cannot save '{0}' records; cannot build XML", strConfigClass), ex)
            Return False
        End Try

        'If successful so far, process the config items
        If String.IsNullOrEmpty(strXml) = False Then

            'Start timing
            Me.mobjStatBuilder_SaveUserConfigLookupItems.StartTiming(True)

            'Process array of items
            Try

                'This is the command to use - apply the xml which will contain the record changes
                Dim strStoredProcedure As String = "csp_UpdateUserConfigEntryMultiple"
                ' Any table value other than ConfigTable uses the UserConfig batch procedure.
                If lngTable = ConfigTableEnum.ConfigTable Then strStoredProcedure = "csp_UpdateConfigEntryMultiple"

                'Open a connection
                cn = Me.GetNewReadWriteConnection(siteID)

                'Connect to SQL server
                If (cn Is Nothing) Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0086", String.Format("Cannot save '{0}' records; Cannot open connection", strConfigClass))
                    Return False
                End If

                'Build the command
                Dim Cmd As IDbCommand = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProcedure)
                With Cmd
                    .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                    .AddNewParameter("@xNewData", DbType.Xml, strXml, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                End With

                Try

                    ' A single call applies every batched change.
                    Cmd.ExecuteNonQuery()

                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0087", String.Format("Cannot save '{0}' records; Cannot execute stored procedure", strConfigClass), ex)
                    Return False
                Finally
                    cn.Close()
                End Try

                'Return value - OK
                Return blnOk

            Catch ex As Exception

                'Respond to error and drop to the return value
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0088", String.Format("Cannot save '{0}' records", strConfigClass), ex)
                Return False

            Finally
                Me.mobjStatBuilder_SaveUserConfigLookupItems.StopTiming(False)
                If (cn Is Nothing = False) Then cn.Close()
            End Try
        End If

        Return blnOk

    End Function

    Public Function SaveLookupValue(ByVal siteID As String,
                                    ByVal lngTable As ConfigTableEnum,
                                    ByVal strConfigClass As String,
                                    ByVal strItemName As String,
                                    ByVal strItemValue As String
                                    ) As Boolean

        ' No description and overwrite on. The existing item, if any, is looked up and reused.
        Return Me.SaveLookupValue2(siteID, lngTable, strConfigClass, strItemName, strItemValue, Nothing, True)

    End Function

    Public Function SaveLookupValue2(ByVal siteID As String,
                                    ByVal lngTable As ConfigTableEnum,
                                    ByVal strConfigClass As String,
                                    ByVal strItemName As String,
                                    ByVal strItemValue As String,
                                    Optional ByVal strItemDescription As String = Nothing,
                                    Optional ByVal overwritingExistingRecord As Boolean = True
                                    ) As Boolean

        'Initialize
        Dim myItem As ConfigLookupItem = Nothing

        ' The sentinel default makes a missing item distinguishable from a stored one, because
        ' GetLookupRecord returns a placeholder rather than Nothing. Any ordinary default
        ' could equal a real stored value.
        Try

            'Validate
            If strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) = False Then
                'Don't throw an exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0089", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            'If no description is supplied, look for an existing item
            If (String.IsNullOrEmpty(strItemDescription) = True) Then

                'Get the current item corresponding to that name (if there is one)
                myItem = Me.GetLookupRecord(siteID, lngTable, strConfigClass, strItemName, "^%${51A01B0D-6FFE-DF11-AF3E-54554344520F}^%$")
                'The description won't be carried through if the only purpose of the call is to set the ItemValue
                If (myItem.ItemValue = "^%${51A01B0D-6FFE-DF11-AF3E-54554344520F}^%$") Then
                    myItem = Nothing
                Else
                    If (String.IsNullOrEmpty(strItemDescription) = False) Then myItem.ItemDescription = strItemDescription
                End If

            End If

            'If Nothing then create a new item
            If (myItem Is Nothing) Then
                ' Reached when a description was supplied or no item exists. The new item has
                ' no GUID, so the save matches on ItemName.
                myItem = New ConfigLookupItem(siteID)
                myItem.ItemName = strItemName
            End If

            'Set the values
            myItem.ItemValue = strItemValue
            ' The description is set from the argument only when one is given.
            If (String.IsNullOrEmpty(strItemDescription) = False) Then myItem.ItemDescription = strItemDescription

            'Save the item
            Return Me.SaveLookupRecord(lngTable, strConfigClass, myItem, overwritingExistingRecord)

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0090", String.Format("Cannot save '{0}' record", strConfigClass), ex)
            ' Nothing converts to False in a Boolean function.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Add or Update C5LOOKUP record for config class configClass in the UserConfig or Config table
    ''' </summary>
    ''' <remarks>If the recorID is Nothing or otherwise not found, the best matching record (ITEMNAME/ITEMVALUE) will be selected and updated instead.</remarks>
    Public Function SaveLookupRecord(
                    ByVal lngTable As ConfigTableEnum,
                    ByVal strConfigClass As String,
                    ByVal record As ConfigLookupItem,
                    Optional ByVal blnOverwriteExistingValue As Boolean = True
                    ) As Boolean

        ' The lookup cache is cleared for every single-record save made through this entry
        ' point.
        Return Me.SaveLookupRecordCore(lngTable, strConfigClass, record, blnOverwriteExistingValue, True)

    End Function

    ''' <summary>
    ''' RecordGUID goes to a ByRef parameter of SaveConfigRecord, so VB writes the GUID returned
    ''' by the procedure back into the property when the property has a setter. ItemName is the
    ''' key matched against the "ItemName" node of the xValue, as a string rather than an
    ''' integer.
    ''' </summary>
    Private Function SaveLookupRecordCore(
                    ByVal lngTable As ConfigTableEnum,
                    ByVal strConfigClass As String,
                    ByVal record As ConfigLookupItem,
                    ByVal blnOverwriteExistingValue As Boolean,
                    ByVal blnCheckLookupCache As Boolean
                    ) As Boolean

        'Initialize
        Dim strXml As String
        Dim blnRecordIsInteger As Boolean

        Try

            'Validate
            If strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) = False Then
                'Don't throw an exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0091", String.Format("Config class '{0}' does not start with '{1}'", strConfigClass, "C5LOOKUP"))
            End If

            'Setup parameters for the C5LOOKUP record
            blnRecordIsInteger = False
            strXml = record.GetXml(False)

            'Save the record
            Return Me.SaveConfigRecord(record.SiteID, _
                                     lngTable, _
                                     strConfigClass, _
                                     record.RecordGUID, _
                                     blnRecordIsInteger, _
                                     record.ItemName, _
                                     "ItemName", _
                                     strXml, _
                                     blnOverwriteExistingValue, _
                                     blnCheckLookupCache)

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0092", "Cannot save C5LOOKUP records", ex)
        End Try

    End Function

    ''' <summary>
    ''' Add or Update a config record, given the key attributes for the record
    ''' </summary>
    Private Function SaveConfigRecord( _
            ByVal siteID As String, _
            ByVal lngTable As ConfigTableEnum, _
            ByVal strConfigClass As String, _
            ByRef recordGuid As Guid?, _
            ByVal blnRecordIDIsInteger As Boolean, _
            ByVal strRecordID As String, _
            ByVal strXValueRecordIdNodeName As String, _
            ByVal strXValue As String, _
            ByVal blnOverwriteExistingValue As Boolean, _
            ByVal blnCheckLookupCache As Boolean _
            ) As Boolean

        'Initialize
        Dim cmd As IDbCommand
        Dim strStoredProc As String
        Dim cn As IDbConnection = Nothing
        Dim result As Object

        Try

            'Clear the cache as someone has changed something
            If blnCheckLookupCache Then
                ' The cache is cleared only for C5LOOKUP classes, and only when the caller
                ' asks for it.
                If strConfigClass.StartsWith("C5LOOKUP", StringComparison.OrdinalIgnoreCase) Then
                    If (Me.mobjLookupCache Is Nothing = False) Then Me.mobjLookupCache.ClearCache(siteID, lngTable, strConfigClass, True)
                End If
            End If

            'Select the stored proc
            Select Case lngTable
                ' Only the Config and UserConfig tables are accepted. Any other value is
                ' reported and returns False before a connection is opened.
                Case ConfigTableEnum.ConfigTable
                    strStoredProc = "csp_UpdateConfigEntry"
                Case ConfigTableEnum.UserConfigTable
                    strStoredProc = "csp_UpdateUserConfigEntry"
                Case Else
                    ' Invalid table specified
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0093", "Cannot insert or update config record; invalid table specified")
                    Return False
            End Select

            'Start timing
            Me.mobjStatBuilder_SaveConfigRecord.StartTiming(True)

            'Open a connection
            cn = Me.GetNewReadWriteConnection(siteID)

            'Connect to SQL server
            If (cn Is Nothing) Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0094", String.Format("Cannot save '{0}' record; Cannot open connection", strConfigClass))
                Return False
            End If

            'Find the GUID if it is not set
            If ((recordGuid Is Nothing OrElse recordGuid = Guid.Empty)) Then
                ' The lookup reuses the connection just opened, so no second connection is
                ' needed for the match.
                recordGuid = Me.FindGuidForExistingRecord(cn, siteID, lngTable, strConfigClass, recordGuid, blnRecordIDIsInteger, strRecordID, strXValueRecordIdNodeName)
            End If

            'Build query
            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProc)
            With cmd
                ' Nothing is sent when no existing record matched. The GUID the procedure
                ' returns is then stored back into recordGuid.
                .AddNewParameter("@recordID", DbType.Guid, recordGuid, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@configClass", DbType.AnsiString, 50, strConfigClass, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@xValue", DbType.Xml, -1, strXValue, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@overwriteExistingValue", DbType.Boolean, blnOverwriteExistingValue, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceMinDateWithNull)
            End With

            'Execute command   
            result = cmd.ExecuteScalar()

            'Was there a result?
            If (result Is Nothing) Then
                ' A missing or unconvertible result is only reported. The method still returns
                ' True, and recordGuid keeps the value it had before the call.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0095", "Unexpected result while saving config record; GUID not returned")

            Else

                'Try to convert and return the GUID of the record
                Try
                    ' DirectCast only accepts a boxed Guid. A GUID returned as a string or
                    ' another type throws here, and the catch reports it.
                    recordGuid = DirectCast(result, Guid)
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0096", "Unexpected result while saving config record; GUID not returned")
                End Try

            End If

            'Finished
            Return True

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0097", String.Format("Cannot save '{0}' record", strConfigClass), ex)
            Return False
        Finally
            Me.mobjStatBuilder_SaveConfigRecord.StopTiming(False)
            If (cn Is Nothing = False) Then cn.Close()
        End Try

    End Function

    ''' <summary>
    ''' This searches only when no usable GUID was given and both the record id and the node
    ''' name are non-empty. Otherwise the input GUID comes back unchanged, possibly Nothing.
    ''' </summary>
    Private Function FindGuidForExistingRecord(
                ByVal cn As IDbConnection, _
                ByVal siteID As String, _
                ByVal lngTable As ConfigTableEnum, _
                ByVal strConfigClass As String, _
                ByVal recordGUID As Guid?, _
                ByVal blnRecordIDIsInteger As Boolean, _
                ByVal strRecordID As String, _
                ByVal strXValueRecordIdNodeName As String) As Guid?

        'Initialize
        Dim cmd As IDbCommand
        Dim rsData As IDataReader = Nothing
        Dim gotData As Boolean

        'Find GUID if not supplied
        If (recordGUID Is Nothing OrElse recordGUID.Value = Guid.Empty) _
                    AndAlso String.IsNullOrEmpty(strXValueRecordIdNodeName) = False _
                    AndAlso String.IsNullOrEmpty(strRecordID) = False Then

            'Build query to return record xml
            cmd = Me.GetSelectCommandForRecordId(cn, siteID, strConfigClass, lngTable, blnRecordIDIsInteger, strRecordID, strXValueRecordIdNodeName, False)

            'Load existing data
            gotData = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, Me.GetConnectionString(siteID), cn, rsData, CommandBehavior.Default)

            'Got data?
            If (gotData = True) Then

                'Read the data: the procedure returns every record of the class, so the one whose
                'record ID node holds strRecordID is looked for
                Do While rsData.Read()
                    Dim idNode As XElement = XElement.Parse("<r>" & rsData.GetStringSafe(0) & "</r>").Element(strXValueRecordIdNodeName)
                    If idNode IsNot Nothing AndAlso String.Equals(idNode.Value, strRecordID, StringComparison.OrdinalIgnoreCase) Then

                        'OK take the GUID
                        recordGUID = rsData.GetGuidSafe(1)
                        Exit Do

                    End If
                Loop

                'Close reader
                rsData.Close()
                ' The reader is closed here because the caller runs its update command on the
                ' same open connection. Only the GUID in column 1 of the matching row is used.
                rsData = Nothing

            End If
        End If

        'Done
        Return recordGUID

    End Function

    ''' <summary>Returns a DBILCommand for Config Class SELECT</summary>
    Private Function GetSelectCommand(cn As IDbConnection,
                                      ByVal siteID As String,
                                      ByVal strConfigClass As String,
                                      ByVal lngTable As ConfigTableEnum,
                                      ByVal strXValueRecordIdNodeName As String) As IDbCommand

        Return Me.GetSelectCommandForRecordId(cn, siteID, strConfigClass, lngTable, True, Nothing, strXValueRecordIdNodeName, True)

    End Function

    ''' <summary>Returns a DBILCommand for Config Class SELECT</summary>
    Private Function GetSelectCommandForRecordId(
                            ByVal cn As IDbConnection,
                            ByVal siteID As String,
                            ByVal strConfigClass As String,
                            ByVal lngTable As ConfigTableEnum,
                            ByVal blnRecordIDIsInteger As Boolean,
                            ByVal strRecordID As String,
                            ByVal strXValueRecordIdNodeName As String,
                            ByVal blnOrderByRecordID As Boolean) As IDbCommand


        'Initialize
        Dim cmd As IDbCommand = Nothing

        Try

            Dim strStoredProcedure As String = "csp_GetConfigData"
            ' Unlike the other methods, any table value other than UserConfigTable falls back
            ' to the Config procedure here.
            If lngTable = ConfigTableEnum.UserConfigTable Then strStoredProcedure = "csp_GetUserConfigData"
            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, strStoredProcedure)
            With cmd

                .AddNewParameter("@siteID", DbType.AnsiString, 10, siteID, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@configClass", DbType.AnsiString, 50, strConfigClass, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
                .AddNewParameter("@knownRootNodeName", DbType.AnsiString, 50, strXValueRecordIdNodeName, ParameterDirection.Input, ZZIDbCommandExtensions.ZeroValueReplacementOption.ReplaceEmptyStringWithNull)

            End With

            'Return the completed  command
            Return cmd

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0098", String.Format("Cannot create Command instance to load '{0}' records", strConfigClass), ex)
            Return Nothing
        End Try

    End Function

#End Region

#Region "DB Backup Status Methods"

    ''' <summary>
    ''' Never returns Nothing. Failures are recorded as ErrorConnectingToDB,
    ''' ErrorCallingStoredProc or ErrorOther in the returned status.
    ''' </summary>
    Public Function GetDBBackupStatus(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As DbBackupStatusSingle

        'Initialise
        Dim blnOK As Boolean = True
        Dim cn As IDbConnection = Nothing
        Dim cmd As IDbCommand
        Dim rsData As IDataReader = Nothing

        'Initialize output instance
        Dim dbBackupStatus As New DbBackupStatusSingle

        Try

            'Connect to SQL server
            cn = Me.GetNewReadWriteConnection(siteID, overrideConnectTimeout)
            ' This check uses the read-write connection, opened with the caller's connect
            ' timeout.
            If (cn Is Nothing) Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", "Cannot get database backup status; Cannot open connection")
                dbBackupStatus.SetBackupState(DbBackupStateEnum.ErrorConnectingToDB, Nothing)
                Return dbBackupStatus
            End If

            'Get the stored proc command to fetch the data
            cmd = ZZDatabaseMethods.GetNewCommandForStoredProcedure(cn, "csp_GetDBBackupStatus")

            'Load a single record
            blnOK = ZZDatabaseMethods.ExecuteCommandAndReturnDataReader(cmd, cn, rsData, CommandBehavior.Default)

            'Did we load the data?
            If (blnOK = False) Then
                dbBackupStatus.SetBackupState(DbBackupStateEnum.ErrorCallingStoredProc, Nothing)
            Else

                'Set backup status from the record
                dbBackupStatus.LoadObjectFromCurrentRecord(rsData)

            End If

            'Return the data we've got
            Return dbBackupStatus

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "C6DBIL-0000", "Cannot get database backup status", ex)
            dbBackupStatus.SetBackupState(DbBackupStateEnum.ErrorOther, Nothing)
            Return dbBackupStatus
        Finally
            If (rsData Is Nothing = False) Then rsData.Close()
            If (cn Is Nothing = False) Then cn.Close()
        End Try

    End Function

#End Region


#Region "Implements IDisposable"
    ''' <summary>
    ''' There are no fields to release, since connections are opened and closed within each
    ''' call.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' dispose managed state (managed objects).
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
