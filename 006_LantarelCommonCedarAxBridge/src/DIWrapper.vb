Option Explicit On

Imports Lantarel.Common.General

''' <summary>
''' Enclosing class to wrap the DI Wrapper COM component.
''' </summary>
''' <remarks>
''' The constructors call the <c>Setup3</c> or <c>Setup4</c> function of the COM component,
''' which initializes it.
''' </remarks>
Public Class DIWrapper
    Implements IDisposable

    ''' <summary>
    ''' Set only by Dispose. Members that call COM throw ObjectDisposedException once it is set. The
    ''' cached-name Utils_ lookups, SetupIsOK and COMVersion do not check it.
    ''' </summary>
    Private mIsDisposed As Boolean

    'the COM DIWrapper object
    Private mDIWrapperCOM As Object

    'the COM type
    Private mWrapperVersion As COMWrapperVersion

    'Cedar System names of all units
    Private mUnitNames() As String

    'ORIS codes for all units
    Private mORISCodes() As String

    'EDR Unit ID codes for all units
    Private mEDRUnitIDs() As String

    'MC names in Master Config db
    Private mLongMCNames() As String
    ''' <summary>
    ''' Same index layout and blanking as mLongMCNames.
    ''' </summary>
    Private mShortMCNames() As String

    'PC names in Master Config db
    Private mLongPCNames() As String
    ''' <summary>
    ''' Same index layout and blanking as mLongPCNames, indexed by PC enum value.
    ''' </summary>
    Private mShortPCNames() As String

    'MATS Startup/Shutdown Process Codes
    Private mMATSStartupPCs As New List(Of Integer)
    ''' <summary>
    ''' Both MATS lists are refilled by LoadPCData and handed out directly by the Utils_MATS
    ''' properties.
    ''' </summary>
    Private mMATSShutdownPCs As New List(Of Integer)


    ''' <summary>
    ''' Constructor called from ContStreaming core when connecting to cems.db
    ''' </summary>
    ''' <param name="dahsID">The ID of the DAHS to connect to</param>
    ''' <param name="clientAppName">A unique Client Name used as a suffix to identify this connection to the db.</param>
    ''' <param name="version">The version of the cwrapper.dll to be used.</param>
    ''' <remarks>
    ''' Getter functions operate only on this connection to the DAHS.
    ''' </remarks>
    Public Sub New(Optional ByVal dahsID As Integer = Nothing, Optional ByVal clientAppName As String = Nothing, _
                   Optional ByVal version As COMWrapperVersion = COMWrapperVersion.Cedar4Wrapper)

        ' In VB, comparing a String with Nothing treats Nothing as "". A missing client name and
        ' an empty one therefore both fall back to the assembly name.
        If (clientAppName = Nothing) Then
            clientAppName = My.Application.Info.AssemblyName
        End If

        ' An Unknown version throws ArgumentOutOfRangeException out of the constructor. A COM
        ' creation failure instead leaves the object constructed, with mDIWrapperCOM Nothing.
        New_CreateDIWrapperObject(version)

        ' Setup is tried only when the COM object exists. Otherwise SetupIsOK stays False and
        ' every COM-backed member returns its failure value.
        If mDIWrapperCOM IsNot Nothing Then
            Dim bolSetupIsOK As Boolean
            Try
                ' dahsID's Optional default of Nothing is 0 for an Integer, so an omitted ID
                ' reaches Setup3 as 0.
                bolSetupIsOK = mDIWrapperCOM.Setup3(dahsID, clientAppName)
            Catch ex As Exception
                ' An exception from Setup3 is reported and treated as a failed setup, so
                ' New_Finish still tears the object down and clears it.
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0001", "Can't setup DI.", ex.Message)
                bolSetupIsOK = False
            End Try
            New_Finish(bolSetupIsOK)
        End If
    End Sub


    ''' <summary>
    ''' Constructor used by Archive.
    ''' </summary>
    ''' <param name="configDB">Name of the master config database: "cedmasternt.mdb".</param>
    ''' <param name="dataDB">Name of a cedar data database: "cem12102002.mdb".</param>
    ''' <param name="userDB">Name of the user database: "cedaruser.mdb".</param>
    ''' <param name="clientAppName">The name of the client application that will make this connection.  Used for debugging.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal configDB As String, ByVal dataDB As String, ByVal userDB As String, ByVal clientAppName As String)

        If (clientAppName = Nothing) Then
            clientAppName = My.Application.Info.AssemblyName
        End If

        ' This constructor always uses the Cedar4 wrapper.
        New_CreateDIWrapperObject()

        If mDIWrapperCOM IsNot Nothing Then
            Dim bolSetupIsOK As Boolean
            Try
                ' On the Cedar4 object, Setup4 takes three database names and the client name. The
                ' AER2 constructor calls a seven-argument Setup4 on the Cedar5 object instead.
                ' Late binding resolves each call at run time.
                bolSetupIsOK = mDIWrapperCOM.Setup4(configDB, dataDB, userDB, clientAppName)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0002", "Can't setup DI.", ex.Message)
                bolSetupIsOK = False
            End Try
            New_Finish(bolSetupIsOK)
        End If
    End Sub


    ''' <summary>
    ''' Constructor used by AER2 V5.
    ''' </summary>
    ''' <param name="siteID">The site ID.</param>
    ''' <param name="alarmDBConnection">The connection string for the Alarm database.</param>
    ''' <param name="configDBConnection">The connection string for the master config database.</param>
    ''' <param name="dataDBConnection">The connection string for the data database.</param>
    ''' <param name="shortTermDataDBConnection">The connection string for the short term data database.</param>
    ''' <param name="realTimeDataDBConnection">The connection string for the real time data database.</param>
    ''' <param name="clientAppName">The name of the client application that will make this connection.  Used for debugging.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal siteID As String, ByVal alarmDBConnection As String, ByVal configDBConnection As String, ByVal dataDBConnection As String, ByVal shortTermDataDBConnection As String, ByVal realTimeDataDBConnection As String, ByVal clientAppName As String)
        If (clientAppName = Nothing) Then
            clientAppName = My.Application.Info.AssemblyName
        End If

        ' This constructor always uses Cedar5. That object's Setup4 takes the site ID, five
        ' connection strings and the client name.
        New_CreateDIWrapperObject(COMWrapperVersion.Cedar5Wrapper)

        If mDIWrapperCOM IsNot Nothing Then
            Dim bolSetupIsOK As Boolean
            Try
                bolSetupIsOK = mDIWrapperCOM.Setup4(siteID, alarmDBConnection, configDBConnection, dataDBConnection, shortTermDataDBConnection, realTimeDataDBConnection, clientAppName)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0182", "Can't setup DI.", ex.Message)
                bolSetupIsOK = False
            End Try
            New_Finish(bolSetupIsOK)
        End If
    End Sub


    ''' <summary>
    ''' Creates an instance of the DI COM component.
    ''' </summary>
    ''' <param name="version">The version of DI to be used.</param>
    Private Sub New_CreateDIWrapperObject(Optional ByVal version As COMWrapperVersion = COMWrapperVersion.Cedar4Wrapper)
        ' Unknown marks "no wrapper" after a failure, so it is refused as a requested version.
        If version = COMWrapperVersion.Unknown Then
            Throw New ArgumentOutOfRangeException
        End If

        ' The version is set before creation and reset to Unknown if either creation fails.
        ' COMVersion is therefore Unknown whenever creation failed.
        mWrapperVersion = version

        Select Case version
            Case COMWrapperVersion.Cedar4Wrapper
                Try
                    ' The ProgID decides which COM server is loaded. CreateObject fails unless
                    ' that ProgID is registered on the machine.
                    mDIWrapperCOM = CreateObject("CWrapperDN.DIWrapper")
                Catch ex As Exception
                    mWrapperVersion = COMWrapperVersion.Unknown
                    mDIWrapperCOM = Nothing

                    MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0003", "Can't create COM object CWrapperDN.DIWrapper.", ex.Message)
                    MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0343", ex.StackTrace.ToString)

                    Return
                End Try

            Case COMWrapperVersion.Cedar5Wrapper
                Try
                    mDIWrapperCOM = CreateObject("C5WrapperDN.DIWrapper")
                Catch ex As Exception
                    mWrapperVersion = COMWrapperVersion.Unknown
                    mDIWrapperCOM = Nothing

                    MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0344", "Can't create COM object C5WrapperDN.DIWrapper.", ex.Message)
                    MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0345", ex.StackTrace.ToString)
                    MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0349", ex.ToString, ex.Source, CStr(ex.InnerException Is Nothing))
                    Return
                End Try

        End Select
    End Sub


    ''' <summary>
    ''' Finishes up intialization for a constructor after the COM component has been constructed.
    ''' </summary>
    ''' <param name="setupSucceeded">True if the DI COM component setup its connection to the database successfully, false if it failed.</param>
    Private Sub New_Finish(ByVal setupSucceeded As Boolean)
        ' Messages are drained first, so problems logged by Setup3 or Setup4 are raised even when
        ' setup failed and the object is dropped below.
        ProcessNewDIMessages()

        If Not setupSucceeded Then
            ' A failed setup is torn down at once. Afterwards mDIWrapperCOM is Nothing, and every
            ' COM-backed member returns its failure value.
            Try
                mDIWrapperCOM.Teardown()
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0008", "Can't teardown DI.", ex.Message)
            End Try
            mDIWrapperCOM = Nothing
            mWrapperVersion = COMWrapperVersion.Unknown
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0004", "Can't setup DI.")
            Return
        End If

        ' The name lookups index these arrays. On any failure all of them are set to Nothing, so
        ' the range-checked Utils_ getters return "" instead of partial data.
        Try
            ' If an exception escapes LoadMCNames or LoadPCData, the unit arrays below are not
            ' read either, and the handler clears every name array.
            LoadMCNames()
            LoadPCData()

            mUnitNames = CType(mDIWrapperCOM.Utils_GetUnitNames(), String())
            mORISCodes = CType(mDIWrapperCOM.Utils_GetEDRUnitORISCodes(), String())
            mEDRUnitIDs = CType(mDIWrapperCOM.Utils_GetEDRUnitIDs(), String())

            'Strip out extra spaces in the Unit ID strings
            For idx As Integer = mEDRUnitIDs.GetLowerBound(0) To mEDRUnitIDs.GetUpperBound(0)
                If mEDRUnitIDs(idx) IsNot Nothing Then
                    mEDRUnitIDs(idx) = mEDRUnitIDs(idx).Trim()
                End If
            Next idx

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0005", "Can't load names from DI.", ex.Message)
            mUnitNames = Nothing
            mORISCodes = Nothing
            mEDRUnitIDs = Nothing
            mLongMCNames = Nothing
            mShortMCNames = Nothing
            mLongPCNames = Nothing
            mShortPCNames = Nothing

        Finally
            ' This runs on success and on failure, so messages from loading the names are always
            ' raised.
            ProcessNewDIMessages()

        End Try
    End Sub


    ''' <summary>
    ''' Initializes mLongMCNames and mShortMCNames.
    ''' </summary>
    Private Sub LoadMCNames()

        ' mLongMCNames and mShortMCNames are both indexed by MC enum value.
        mLongMCNames = CType(mDIWrapperCOM.Utils_GetLongMCNames, String())
        mShortMCNames = CType(mDIWrapperCOM.Utils_GetShortMCNames, String())

        'Clear out MC names which are not names in the database
        For idx As Integer = mLongMCNames.GetLowerBound(0) To mLongMCNames.GetUpperBound(0)
            ' The short array is walked with the long array's bounds, so both arrays must share
            ' bounds. A shorter short array throws here, and New_Finish then clears all names.
            ' Slots that are not monitor codes are blanked, so their lookups return "".
            If Not MCFunctions.IsMonitorCode(CType(idx, MCFunctions.MCEnum)) Then
                mLongMCNames(idx) = ""
                mShortMCNames(idx) = ""
            End If
        Next idx
    End Sub


    ''' <summary>
    ''' Loads the Process Code Names.  Provides Startup/Shutdown PC DATA
    ''' </summary>
    ''' <remarks>
    ''' Assumes that mDIWrapperCOM is not Nothing.  Also assumes that all other initialization has been done.
    ''' </remarks>
    Private Sub LoadPCData()
        ' Each name fetch has its own handler and message code. The loop below indexes both
        ' arrays, so it needs both fetches to have succeeded with the same bounds.
        Try
            mLongPCNames = CType(mDIWrapperCOM.Utils_GetLongPCNames, String())
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0318", "Error in determining Process Code long names", ex.Message)
        End Try

        Try
            mShortPCNames = CType(mDIWrapperCOM.Utils_GetShortPCNames(), String())
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0319", "Error in determining Process Code short names", ex.Message)
        End Try

        '
        'MATS Complicance
        '
        mMATSStartupPCs.Clear()
        ' The Clear just above keeps a repeated load from adding this code twice. The same applies
        ' to the shutdown list.
        mMATSStartupPCs.Add(3)

        mMATSShutdownPCs.Clear()
        mMATSShutdownPCs.Add(4)

        'Clear out PC names which are not names in the database
        For idx As Integer = mLongPCNames.GetLowerBound(0) To mLongPCNames.GetUpperBound(0)
            ' Slots that are not process codes are blanked, so Utils_GetLongPCName and
            ' Utils_GetShortPCName return "" for them.
            If Not PCFunctions.IsProcessCode(idx) Then
                mLongPCNames(idx) = ""
                mShortPCNames(idx) = ""
            End If
        Next idx
    End Sub

    ''' <summary>
    ''' Returns true if the DI COM component is connected to the databases.
    ''' </summary>
    Public ReadOnly Property SetupIsOK() As Boolean
        Get
            ' SetupIsOK does not check disposal. After Dispose it returns False instead of
            ' throwing.
            Return mDIWrapperCOM IsNot Nothing
        End Get
    End Property


    ''' <summary>
    ''' Returns the version of the COM Wrapper being used.
    ''' </summary>
    Public ReadOnly Property COMVersion() As COMWrapperVersion
        Get
            Return mWrapperVersion
        End Get
    End Property


    ''' <summary>
    ''' Closes the connection to the database.
    ''' </summary>
    ''' <remarks>
    ''' After this function is called, the object can no longer be used.  A new one must be created.
    ''' 
    ''' This function calls mDIWrapperCOM.Teardown().
    ''' </remarks>
    Private Sub Cleanup()
        ' After a failed setup the COM object has already been torn down and released, so there is
        ' nothing left to close.
        If mDIWrapperCOM Is Nothing Then Return

        ' Messages are drained before Teardown, while the COM object can still answer.
        ProcessNewDIMessages()

        Try
            mDIWrapperCOM.Teardown()
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0008", "Can't teardown DI.", ex.Message)
        End Try

        ' The object is released even if Teardown threw, so SetupIsOK turns False either way.
        mDIWrapperCOM = Nothing
        mWrapperVersion = COMWrapperVersion.Unknown
    End Sub


    ''' <summary>
    ''' Releases the resources associated with this object.
    ''' </summary>
    ''' <remarks>
    ''' This function calls mDIWrapperCOM.Teardown().
    ''' </remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose may be called any number of times. Only the first call tears down the COM
        ' object.
        If Not mIsDisposed Then
            ' Cleanup must run before mIsDisposed is set. ProcessNewDIMessages returns at once
            ' when the flag is True, so the messages left by the last COM calls would otherwise
            ' never be raised.
            Cleanup()
            GC.SuppressFinalize(Me)
            mIsDisposed = True
        End If
    End Sub


    ''' <summary>
    ''' Gets messages stored by the new DI and gives them to MessageRaising.
    ''' </summary>
    Private Sub ProcessNewDIMessages()
        ' Once disposed, or when there is no COM object, this does nothing. That lets it be called
        ' from any Finally block without checks.
        If mIsDisposed Then Return
        If mDIWrapperCOM Is Nothing Then Return

        Dim list As String
        Try
            list = CStr(mDIWrapperCOM.GetAndClearProblemsList())
            ' Nothing is raised when StringRoutines.IsStringNZ is true for the list.
            If StringRoutines.IsStringNZ(list) Then
                Return
            End If
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0009", "Can't get DI messages.", ex.Message)
            Return
        End Try

        ' Problems come back as one tab-separated string. Each part is raised as its own Debug
        ' message with an empty message code.
        Dim allMessages() As String = list.Split(vbTab)
        For idx As Integer = 0 To allMessages.GetUpperBound(0)
            MessageRaising.RaiseMessage(SeverityLevel.Debug, "", allMessages(idx))
        Next idx
    End Sub


    ''' <summary>
    ''' Gets the full pathname of the cedar directory, eg C:\cedar.
    ''' </summary>
    Public ReadOnly Property SelectedDahs_CedarDir() As String
        Get
            ' Every getter of this kind throws once disposed. It returns "" both when setup failed
            ' and when the COM call threw, so "" cannot tell a failure from an empty setting.
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_CedarDir, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0010", "Can't get SelectedDahs_CedarDir.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property


    ''' <summary>
    ''' Gets the full pathname of the cedar system directory, eg C:\CEDARSYS
    ''' </summary>
    Public ReadOnly Property SelectedDahs_CedarSystemDir() As String
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_CedarSystemDir, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0011", "Can't get SelectedDahs_CedarSystemDir.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property


    ''' <summary>
    ''' Gets the name of the master config database, eg "cedmaster.mdb"
    ''' </summary>
    Public ReadOnly Property SelectedDahs_ConfigDBName() As String
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_ConfigDBName, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0012", "Can't get SelectedDahs_ConfigDBName.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property


    ''' <summary>
    ''' Gets the complete name of the selected dahs db, eg: "cem01012003.mdb"
    ''' </summary>
    Public ReadOnly Property SelectedDahs_DahsCompleteName() As String
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_DahsCompleteName, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0013", "Can't get SelectedDahs_DahsCompleteName.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property


    ''' <summary>
    ''' Gets the ID of the selected dahs.
    ''' </summary>
    Public ReadOnly Property SelectedDahs_DahsID() As Integer
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            ' 0 is returned both when setup failed and on a COM error.
            If mDIWrapperCOM Is Nothing Then Return 0
            Dim res As Integer
            Try
                res = CInt(mDIWrapperCOM.SelectedDahs_DahsID)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0014", "Can't get SelectedDahs_DahsID.", ex.Message)
                res = 0
            End Try

            Return res
        End Get
    End Property


    ''' <summary>
    ''' Returns the name of the cedar data database, eg: "cem00.mdb".
    ''' </summary>
    Public ReadOnly Property SelectedDahs_DataDBName() As String
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_DataDBName, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0015", "Can't get SelectedDahs_DataDBName.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property


    ''' <summary>
    ''' Returns true if data gathering is done remotely.
    ''' </summary>
    Public ReadOnly Property SelectedDahs_SelectedDAHSIsRemote() As Boolean
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            ' False doubles as the failure value, so a failure reads as "not remote".
            If mDIWrapperCOM Is Nothing Then Return False
            Dim res As Boolean
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_SelectedDAHSIsRemote, Boolean)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0016", "Can't get SelectedDahs_SelectedDAHSIsRemote.", ex.Message)
                res = False
            End Try

            Return res
        End Get
    End Property


    ''' <summary>
    ''' Gets the name of the user database, eg: "cedaruser.mdb".
    ''' </summary>
    Public ReadOnly Property SelectedDahs_UserDBName() As String
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_UserDBName, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0017", "Can't get SelectedDahs_UserDBName.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property

    ''' <summary>
    ''' Returns the connection string for the alarm database.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedDahs_AlarmConnection() As String
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_AlarmConnection, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0190", "Can't get SelectedDahs_AlarmConnection.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property

    ''' <summary>
    ''' Returns the connection string for the master config database.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedDahs_ConfigConnection() As String
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_ConfigConnection, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0191", "Can't get SelectedDahs_ConfigConnection.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property

    ''' <summary>
    ''' Returns the connection string for the data database.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedDahs_DataConnection() As String
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_DataConnection, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0192", "Can't get SelectedDahs_DataConnection.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property

    ''' <summary>
    ''' Returns the connecting string for the real time database.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedDahs_RealtimeConnection() As String
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_RealtimeConnection, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0193", "Can't get SelectedDahs_RealtimeConnection.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property

    ''' <summary>
    ''' Returns the connecting string for the short term data database.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedDahs_DataShortTermConnection() As String
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_DataShortTermConnection, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0198", "Can't get SelectedDahs_DataShortTermConnection.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property

    ''' <summary>
    ''' Returns the Site ID string.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedDahs_SiteID() As String
        Get
            If mIsDisposed Then
                Throw New ObjectDisposedException(TypeName(Me))
            End If
            If mDIWrapperCOM Is Nothing Then Return ""
            Dim res As String
            Try
                res = CType(mDIWrapperCOM.SelectedDahs_SiteID, String)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0199", "Can't get SelectedDahs_SiteID.", ex.Message)
                res = ""
            End Try

            Return res
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of PIDs of a particular type X.
    ''' </summary>
    ''' <param name="paramType">The type of parameter (see <see cref="ParameterTypeEnum"/>).</param>
    ''' <returns>An array of PIDs.  Returns Nothing in case of an error.</returns>
    Public Function GetListOfTypeXPIDs(ByVal paramType As ParameterTypeEnum) As Integer()
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        ' Nothing covers three cases: no COM object, a COM error, and a list string that
        ' StringRoutines.IsStringNZ accepts. Callers must test for Nothing before use.
        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim listOfPIDs As String
        Try
            ' paramType is passed to COM as its enum value.
            listOfPIDs = CStr(mDIWrapperCOM.GetListOfTypeXPIDs(paramType))
            Return TranslateStringListIntoIntegerArray(listOfPIDs)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0018", "Can't get GetListOfTypeXPIDs.", ex.Message)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Gets a list of PIDs which are 75% CGA PIDs.
    ''' </summary>
    ''' <returns>An array of PIDs.  Returns Nothing in case of an error.</returns>
    Public Function GetListOf75CalPIDs() As Integer()
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim listOfPIDs As String
        Try
            listOfPIDs = CStr(mDIWrapperCOM.GetListOf75CalPIDs())
            Return TranslateStringListIntoIntegerArray(listOfPIDs)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0019", "Can't get GetListOf75CalPIDs.", ex.Message)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Gets a list of PIDs which are part of a 75% CGA.
    ''' </summary>
    ''' <returns>An array of PIDs.  Returns Nothing in case of an error.</returns>
    Public Function GetListOf75LinearityPIDs() As Integer()
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim listOfPIDs As String
        Try
            listOfPIDs = CStr(mDIWrapperCOM.GetListOf75LinearityPIDs())
            Return TranslateStringListIntoIntegerArray(listOfPIDs)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0020", "Can't get GetListOf75LinearityPIDs.", ex.Message)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Gets a list of PIDs which are 75% activity PIDs
    ''' </summary>
    ''' <returns>An array of PIDs.  Returns Nothing in case of an error.</returns>
    ''' <remarks></remarks>
    Public Function GetListOf75PMACAPIDs() As Integer()
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim listOfPIDs As String
        Try
            ' The COM member called here is GetListOf75PMACAs. The parsing is the same as for the
            ' other PID lists.
            listOfPIDs = CStr(mDIWrapperCOM.GetListOf75PMACAs())
            Return TranslateStringListIntoIntegerArray(listOfPIDs)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0307", "Can't get GetListOf75ACAPIDs.", ex.Message)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Gets a list of PIDs which are 75% Interface Check PIDs
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetListOf75IntfCheckPIDs() As Integer()
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim listOfPIDs As String
        Try
            listOfPIDs = CStr(mDIWrapperCOM.GetListOf75IntfCheckPIDs())
            Return TranslateStringListIntoIntegerArray(listOfPIDs)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0021", "Can't get GetListOf75IntfCheckPIDs.", ex.Message)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Gets the format for a PID.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <returns>The format string.  If operation failed, returns the empty string.</returns>
    ''' <remarks></remarks>
    Public Function Param_Fmt(ByVal pid As Integer) As String
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return ""

        Dim res As String
        Try
            res = CType(mDIWrapperCOM.Param_Fmt(pid), String)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0022", "Can't get Param_Fmt.", ex.Message, "PID=" & PIDToStr(pid))
            res = ""
        End Try

        Return res
    End Function


    ''' <summary>
    ''' Returns true if the PID records the value but not associated MC.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <returns>Boolean.  See description.</returns>
    ''' <remarks></remarks>
    Public Function Param_IsDBDataIO(ByVal pid As Integer) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return False

        Dim res As Boolean
        Try
            res = CBool(mDIWrapperCOM.Param_IsDBDataIO(pid))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0023", "Can't get Param_IsDBDataIO.", ex.Message, "PID=" & PIDToStr(pid))
            res = False
        End Try

        Return res
    End Function


    ''' <summary>
    ''' Gets the measurement units for the PID.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <returns>String.  Name of units, unless error in which case empty string.</returns>
    ''' <remarks></remarks>
    Public Function Param_MeasUnits(ByVal pid As Integer) As String
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If mDIWrapperCOM Is Nothing Then Return ""

        Dim res As String
        Try
            res = CType(mDIWrapperCOM.Param_MeasUnits(pid), String)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0024", "Can't get Param_MeasUnits.", ex.Message, "PID=" & PIDToStr(pid))
            res = ""
        End Try

        Return res
    End Function


    ''' <summary>
    ''' Gets the short name of a PID.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <returns>The short name.  Returns the empty string if the operation failed.</returns>
    Public Function Param_Name(ByVal pid As Integer) As String
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If mDIWrapperCOM Is Nothing Then Return ""

        Dim res As String
        Try
            res = CType(mDIWrapperCOM.Param_Name(pid), String)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0025", "Can't get Param_Name.", ex.Message, "PID=" & PIDToStr(pid))
            res = ""
        End Try

        Return res
    End Function


    ''' <summary>
    ''' Determines whether a PID exists in the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <returns>True if the PID exists, false if it does not exist or there was an error thrown.</returns>
    Public Function Param_DoesExist(ByVal pid As Integer) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return False

        Dim exists As Boolean
        Try
            exists = CType(mDIWrapperCOM.Param_DoesExist(pid), Boolean)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0026", "Can't get Param_DoesExist.", ex.Message, "PID=" & PIDToStr(pid))
            exists = False
        End Try

        Return exists
    End Function


    ''' <summary>
    ''' Given a source PID, get all the PIDs which are used to compute the value of the PID.
    ''' </summary>
    ''' <param name="pid">The source PID.</param>
    ''' <param name="editablePIDs">Returns the editable PIDs.</param>
    ''' <param name="constantPIDs">Returns the constant PIDs.</param>
    ''' <returns>True if the method succeeded, false if it failed.</returns>
    ''' <remarks>
    ''' NOTE: Only compute PIDs have sources.  Thus only compute PIDs may be passed into pid.
    ''' 
    ''' on failure, editablePIDs and constantPIDs will be set to null.
    ''' </remarks>
    Public Function Param_FindPIDsUsedByPID(ByVal pid As Integer, ByRef editablePIDs() As Integer, ByRef constantPIDs() As Integer) As Boolean
        ' Both outputs are cleared before the disposal check. They are therefore Nothing on every
        ' early exit, including when ObjectDisposedException is thrown.
        editablePIDs = Nothing
        constantPIDs = Nothing
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return False

        Try
            Dim strEditablePIDs As String = ""
            Dim strConstantPIDs As String = ""

            ' Late binding passes the two string variables by reference, so the COM call can fill
            ' them. They are then parsed below as ";"-separated PID lists.
            Dim bolRes As Boolean = CType(mDIWrapperCOM.Param_FindPIDsUsedByPID(pid, strEditablePIDs, strConstantPIDs), Boolean)
            If Not bolRes Then Return False

            editablePIDs = TranslateStringListIntoIntegerArray(strEditablePIDs)
            constantPIDs = TranslateStringListIntoIntegerArray(strConstantPIDs)

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0027", "Can't get Param_FindPIDsUsedByPID.", ex.Message, "PID=" & PIDToStr(pid))
            Return False
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Given a string list of integers, separated by ";", translates this list into
    ''' an integer array.
    ''' </summary>
    ''' <param name="strList">A string, list of integers, separated by ";".</param>
    ''' <returns>An integer array.  Returns Nothing on an error.</returns>
    Private Function TranslateStringListIntoIntegerArray(ByVal strList As String) As Integer()
        ' Example: "12;7;300" gives {12, 7, 300}. Each part must be integer text. A trailing ";"
        ' yields an empty last part, and CInt("") throws. Every caller in this class catches that
        ' and returns Nothing or False. Whenever StringRoutines.IsStringNZ holds for the input,
        ' the result is Nothing, the same as on an error.
        If StringRoutines.IsStringNZ(strList) Then Return Nothing

        Dim strParts() As String = Split(strList, ";")
        If strParts.Length = 0 Then Return Nothing

        Dim res(strParts.GetUpperBound(0)) As Integer
        For idx As Integer = strParts.GetLowerBound(0) To strParts.GetUpperBound(0)
            res(idx) = CInt(strParts(idx))
        Next idx
        Return res
    End Function


    ''' <summary>
    ''' Gets the data array of a compute or constant PID for one quarter.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="firstDateInQuarter">The first day of the quarter whose data is requested.</param>
    ''' <param name="key">The key associated with this DPA.</param>
    ''' <returns>The DPA.</returns>
    ''' <remarks></remarks>
    Public Function Param_GetDPA_TermiteDecimalMC(ByVal pid As Integer, _
                                        ByVal firstDateInQuarter As Date, _
                                        ByVal key As String _
                                        ) As DPANumericFromPID(Of TermiteDecimalMC)

        ' This returns one value per hour of the quarter. The count comes from
        ' CalendarRoutines.GetHoursInQuarter, and each interval is one hour long.
        Return Param_GetDPA_TermiteDecimalMC( _
        pid, _
        firstDateInQuarter, _
        CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), _
        New TimeInterval(1, DateInterval.Hour), _
        key _
        )
    End Function


    ''' <summary>
    ''' Gets the data array of a compute or constant PID for several intervals.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="periodStart">The start of the first interval.</param>
    ''' <param name="count">The number of intervals to get.</param>
    ''' <param name="interval">The interval.</param>
    ''' <param name="key">The key associated with this DPA.</param>
    ''' <returns>The DPA.</returns>
    ''' <remarks></remarks>
    Public Function Param_GetDPA_TermiteDecimalMC(ByVal pid As Integer, _
                                        ByVal periodStart As Date, _
                                        ByVal count As Integer, _
                                        ByVal interval As TimeInterval, _
                                        ByVal key As String _
                                        ) As DPANumericFromPID(Of TermiteDecimalMC)

        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        ' Nothing here means there is no COM object. A failed read also returns Nothing, after its
        ' messages are drained.
        If Me.mDIWrapperCOM Is Nothing Then Return Nothing

        'Get the data back into a simple array
        Dim fltData(0 To (count - 1)) As Single
        Dim mcData(0 To (count - 1)) As MCFunctions.MCEnum
        Dim nullData(0 To (count - 1)) As Boolean


        'Get the data from the DI
        'NOTE: This call throws no error, so we must assume it succeeds.
        Try
            ' Late binding passes the three array variables by reference, so the COM call can fill
            ' them in place. They are sized to count beforehand.
            mDIWrapperCOM.Param_GetDataArray_Single( _
            pid, _
            periodStart, _
            count, _
            interval.IntervalTypeVB6, _
            interval.IntervalLength, _
            fltData, _
            mcData, _
            nullData)
        Catch ex As Exception
            ' The Finally below still drains the COM messages before this Nothing reaches the
            ' caller.
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0028", "Call to DI.Param_GetDataArray_Single failed.", ex.Message, "PID=" & PIDToStr(pid), "PeriodStart=" & periodStart.ToString())
            Return Nothing
        Finally
            'Process the call to DI.Param_GetDataArray_Single()
            ProcessNewDIMessages()
        End Try

        ' The result holds one value per requested interval, in the same order as the arrays.
        ' Index 0 is the interval that starts at periodStart.
        Dim res As New DPANumericFromPID(Of TermiteDecimalMC)(pid, periodStart, count, interval, key)
        For idx As Integer = 0 To fltData.Length - 1
            Dim termiteValue As New TermiteDecimalMC()
            If nullData(idx) Then
                ' A null entry still receives its MC on the next line, so an interval with no
                ' value keeps its monitor code.
                termiteValue = CType(TermiteDecimalMC.Null, TermiteDecimalMC)
            Else
                ' New Decimal(Single) rounds to seven significant digits. A stored 0.1F therefore
                ' becomes 0.1 rather than its binary value 0.100000001490116.
                termiteValue.Value = New Decimal(fltData(idx))
            End If
            termiteValue.MC = mcData(idx)
            res.SetValue(idx, termiteValue)
        Next idx

        Return res
    End Function


    ''' <summary>
    ''' Gets the data array of a compute or constant PID for one quarter.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="firstDateInQuarter">The first day of the quarter whose data is requested.</param>
    ''' <param name="key">The key associated with this DPA.</param>
    ''' <returns>The DPA.</returns>
    ''' <remarks></remarks>
    Public Function Param_GetDPA_TermiteDecimal(ByVal pid As Integer, _
                                        ByVal firstDateInQuarter As Date, _
                                        ByVal key As String _
                                        ) As DPANumericFromPID(Of TermiteDecimal)

        ' This is the same quarter-of-hours request as the MC overload.
        Return Param_GetDPA_TermiteDecimal( _
        pid, _
        firstDateInQuarter, _
        CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), _
        New TimeInterval(1, DateInterval.Hour), _
        key _
        )
    End Function


    ''' <summary>
    ''' Gets the data array of a compute or constant PID for several intervals.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="periodStart">The start of the first interval.</param>
    ''' <param name="count">The number of intervals to get.</param>
    ''' <param name="interval">The interval.</param>
    ''' <param name="key">The key associated with this DPA.</param>
    ''' <returns>The DPA.</returns>
    ''' <remarks></remarks>
    Public Function Param_GetDPA_TermiteDecimal(ByVal pid As Integer, _
                                        ByVal periodStart As Date, _
                                        ByVal count As Integer, _
                                        ByVal interval As TimeInterval, _
                                        ByVal key As String _
                                        ) As DPANumericFromPID(Of TermiteDecimal)

        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return Nothing

        'Get the data back into a simple array
        Dim fltData(0 To (count - 1)) As Single
        Dim mcData(0 To (count - 1)) As MCFunctions.MCEnum
        Dim nullData(0 To (count - 1)) As Boolean


        'Get the data from the DI
        'NOTE: This call throws no error, so we must assume it succeeds.
        Try
            mDIWrapperCOM.Param_GetDataArray_Single( _
            pid, _
            periodStart, _
            count, _
            interval.IntervalTypeVB6, _
            interval.IntervalLength, _
            fltData, _
            mcData, _
            nullData)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0029", "Call to DI.Param_GetDataArray_Single failed.", ex.Message, "PID=" & PIDToStr(pid), "PeriodStart=" & periodStart.ToString())
            Return Nothing
        Finally
            'Process the call to DI.Param_GetDataArray_Single()
            ProcessNewDIMessages()
        End Try

        Dim res As New DPANumericFromPID(Of TermiteDecimal)(pid, periodStart, count, interval, key)
        For idx As Integer = 0 To fltData.Length - 1
            Dim fltVal As TermiteDecimal = New TermiteDecimal()
            If nullData(idx) Then
                fltVal = TermiteDecimal.Null
            Else
                fltVal = CType(New Decimal(fltData(idx)), TermiteDecimal)
            End If
            res.SetValue(idx, fltVal)
        Next idx

        Return res
    End Function


    ''' <summary>
    ''' Gets the data array of a compute or constant PID for one quarter.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="firstDateInQuarter">The first day of the quarter whose data is requested.</param>
    ''' <param name="key">The key associated with this DPA.</param>
    ''' <returns>The DPA.</returns>
    ''' <remarks></remarks>
    Public Function Param_GetDPA_String(ByVal pid As Integer, _
                                        ByVal firstDateInQuarter As Date, _
                                        ByVal key As String _
                                        ) As DPAFromPID(Of String)

        ' This is the same quarter-of-hours request as the numeric overloads.
        Return Param_GetDPA_String( _
        pid, _
        firstDateInQuarter, _
        CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), _
        New TimeInterval(1, DateInterval.Hour), _
        key _
        )
    End Function


    ''' <summary>
    ''' Gets the data array of a compute or constant PID for several intervals.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="periodStart">The start of the first interval.</param>
    ''' <param name="count">The number of intervals to get.</param>
    ''' <param name="interval">The interval.</param>
    ''' <param name="key">The key associated with this DPA.</param>
    ''' <returns>The DPA.</returns>
    ''' <remarks></remarks>
    Public Function Param_GetDPA_String(ByVal pid As Integer, _
                                        ByVal periodStart As Date, _
                                        ByVal count As Integer, _
                                        ByVal interval As TimeInterval, _
                                        ByVal key As String _
                                        ) As DPAFromPID(Of String)

        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return Nothing

        'Get the data back into a simple array
        Dim aryData(0 To (count - 1)) As String
        Dim aryMC(0 To (count - 1)) As MCFunctions.MCEnum

        'Get the data from the DI
        'NOTE: This call throws no error, so we must assume it succeeds.
        Try
            mDIWrapperCOM.Param_GetDataArray_String( _
            pid, _
            periodStart, _
            count, _
            interval.IntervalTypeVB6, _
            interval.IntervalLength, _
            aryData, _
            aryMC)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0031", "Call to DI.Param_GetDataArray_String failed.", ex.Message, "PID=" & PIDToStr(pid), "PeriodStart=" & periodStart.ToString())
            Return Nothing
        Finally
            'Process the call to DI.Param_GetDataArray_String()
            ProcessNewDIMessages()
        End Try

        Dim res As New DPAFromPID(Of String)(pid, periodStart, count, interval, key)
        For idx As Integer = 0 To aryData.Length - 1
            res.SetValue(idx, aryData(idx))
        Next idx

        Return res
    End Function


    ''' <summary>
    ''' Gets the data array of a compute or constant PID for one quarter.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="firstDateInQuarter">The first day of the quarter whose data is requested.</param>
    ''' <param name="key">The key associated with this DPA.</param>
    ''' <returns>The DPA.</returns>
    ''' <remarks></remarks>
    Public Function Param_GetDPA_StringMC(ByVal pid As Integer, _
                                        ByVal firstDateInQuarter As Date, _
                                        ByVal key As String _
                                        ) As DPAFromPID(Of TermiteStringMC)

        ' This is the same quarter-of-hours request as the numeric overloads.
        Return Param_GetDPA_StringMC( _
        pid, _
        firstDateInQuarter, _
        CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), _
        New TimeInterval(1, DateInterval.Hour), _
        key _
        )
    End Function

    ''' <summary>
    ''' Gets the data array of a compute or constant PID for several intervals.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="periodStart">The start of the first interval.</param>
    ''' <param name="count">The number of intervals to get.</param>
    ''' <param name="interval">The interval.</param>
    ''' <param name="key">The key associated with this DPA.</param>
    ''' <returns>The DPA.</returns>
    ''' <remarks></remarks>
    Public Function Param_GetDPA_StringMC(ByVal pid As Integer, _
                                        ByVal periodStart As Date, _
                                        ByVal count As Integer, _
                                        ByVal interval As TimeInterval, _
                                        Optional ByVal key As String = "" _
                                        ) As DPAFromPID(Of TermiteStringMC)

        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return Nothing

        'Get the data back into a simple array
        Dim aryData(0 To (count - 1)) As String
        Dim aryMC(0 To (count - 1)) As MCFunctions.MCEnum

        'Get the data from the DI
        'NOTE: This call throws no error, so we must assume it succeeds.
        Try
            mDIWrapperCOM.Param_GetDataArray_String( _
            pid, _
            periodStart, _
            count, _
            interval.IntervalTypeVB6, _
            interval.IntervalLength, _
            aryData, _
            aryMC)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0031", "Call to DI.Param_GetDataArray_String failed.", ex.Message, "PID=" & PIDToStr(pid), "PeriodStart=" & periodStart.ToString())
            Return Nothing
        Finally
            'Process the call to DI.Param_GetDataArray_String()
            ProcessNewDIMessages()
        End Try

        Dim res As New DPAFromPID(Of TermiteStringMC)(pid, periodStart, count, interval, key)
        For idx As Integer = 0 To aryData.Length - 1
            ' Each string is paired with the MC at the same index.
            Dim val As New TermiteStringMC(aryData(idx), aryMC(idx))
            res.SetValue(idx, val)
        Next idx

        Return res
    End Function


    ''' <summary>
    ''' Calls the Special Value function.  Always returns the Minutes Operating for that hour.
    ''' </summary>
    ''' <param name="pid">pid to test</param>
    ''' <param name="firstTStamp">Time Stamp of first interval</param>
    ''' <param name="lastTStamp">Time Stamp of last interval</param>
    ''' <returns>Minutes Operating</returns>
    ''' <remarks></remarks>
    Public Function Param_CallSpecialFunction_CalcOpTime(ByVal pid As Integer, _
                                                ByVal firstTStamp As Date, _
                                                ByVal lastTStamp As Date _
                                                ) As Integer

        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return 0


        Try
            ' 0 is both the failure value and a possible real result, so a failed call reads as
            ' zero minutes operating.
            Return CInt(mDIWrapperCOM.Param_CallSF_CalcOpTime(pid, firstTStamp, lastTStamp))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0032", "Can't call Param_CallSF_CalcOpTime.", ex.Message, "PID=" & PIDToStr(pid))
            Return 0
        End Try

    End Function


    ''' <summary>
    ''' Gets a special value of a PID.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="specialValue">The field to get.</param>
    ''' <returns>The special value.</returns>
    ''' <remarks></remarks>
    Public Function Param_GetSpecialValue_Integer(ByVal pid As Integer, ByVal specialValue As SpecialValueIntegerEnum) As Integer
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return 0

        Try
            ' 0 is returned on failure and cannot be told apart from a stored 0.
            Return CInt(mDIWrapperCOM.Param_GetSpecialValue_Int32(pid, specialValue))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0033", "Can't get Param_GetSpecialValue_Long.", ex.Message, "PID=" & PIDToStr(pid))
            Return 0
        End Try

    End Function


    ''' <summary>
    ''' Gets a special value of a PID.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="specialValue">The field to get.</param>
    ''' <returns>The special value.</returns>
    ''' <remarks></remarks>
    Public Function Param_GetSpecialValue_Boolean(ByVal pid As Integer, ByVal specialValue As SpecialValueIntegerEnum) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return False

        Try
            ' This also takes a SpecialValueIntegerEnum. It returns False on failure.
            Return CBool(mDIWrapperCOM.Param_GetSpecialValue_Boolean(pid, specialValue))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0034", "Can't get Param_GetSpecialValue_Long.", ex.Message, "PID=" & PIDToStr(pid))
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Gets a special value of a PID.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="specialValue">The field to get.</param>
    ''' <returns>The special value.</returns>
    Public Function Param_GetSpecialValue_String(ByVal pid As Integer, ByVal specialValue As SpecialValueIntegerEnum) As String
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return ""

        Try
            ' "" is returned on failure.
            Return CStr(mDIWrapperCOM.Param_GetSpecialValue_String(pid, specialValue))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0208", "Can't get Param_GetSpecialValue_String.", ex.Message, "PID=" & PIDToStr(pid))
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes an MC to the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="tstamp">The time stamp.</param>
    ''' <param name="mc">The monitor code to be written.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Param_WriteMC(ByVal pid As Integer, _
                                      ByVal tstamp As DateTime, _
                                      ByVal mc As MCFunctions.MCEnum _
                                      ) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If Me.mDIWrapperCOM Is Nothing Then Return False

        Try
            ' Each write drains COM messages in Finally. Problems logged during the write are
            ' raised whether the call returned, failed or threw.
            Return CBool(mDIWrapperCOM.Param_WriteMC(pid, tstamp, mc))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0035", "Call to DI.Param_WriteMC failed.", _
                ex.Message, "PID=" & PIDToStr(pid), "TStamp=" & tstamp.ToString(), "MC=" & CStr(CInt(mc)))
            Return False
        Finally
            'Process the call to DI.Param_WriteMC()
            ProcessNewDIMessages()
        End Try
    End Function


    ''' <summary>
    ''' Writes a Null to the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="tstamp">The time stamp.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Param_WriteValue_Null(ByVal pid As Integer, _
                                              ByVal tstamp As DateTime _
                                              ) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If Me.mDIWrapperCOM Is Nothing Then Return False

        Try
            Return CBool(mDIWrapperCOM.Param_WriteValue_Null(pid, tstamp))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0036", "Call to DI.Param_WriteValue_Null failed.", _
                ex.Message, "PID=" & PIDToStr(pid), "TStamp=" & tstamp.ToString())
            Return False
        Finally
            'Process the call to DI.Param_WriteValue_Null()
            ProcessNewDIMessages()
        End Try
    End Function


    ''' <summary>
    ''' Writes a long value to the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="tstamp">The time stamp.</param>
    ''' <param name="value">The value to be written.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Param_WriteValue_Integer(ByVal pid As Integer, _
                                     ByVal tstamp As DateTime, _
                                     ByVal value As Integer _
                                     ) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If Me.mDIWrapperCOM Is Nothing Then Return False

        Try
            Return CBool(mDIWrapperCOM.Param_WriteValue_Integer(pid, tstamp, value))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0037", "Call to DI.Param_WriteValue_Integer failed.", _
                ex.Message, "PID=" & PIDToStr(pid), "TStamp=" & tstamp.ToString(), "Value=" & CStr(value))
            Return False
        Finally
            'Process the call to DI.Param_WriteValue_Integer()
            ProcessNewDIMessages()
        End Try
    End Function


    ''' <summary>
    ''' Writes a double value to the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="tstamp">The time stamp.</param>
    ''' <param name="value">The value to be written.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Public Function Param_WriteValue_Double(ByVal pid As Integer, _
                                    ByVal tstamp As DateTime, _
                                    ByVal value As Double _
                                    ) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If Me.mDIWrapperCOM Is Nothing Then Return False

        Try
            ' CSng narrows the Double to a Single, which keeps about seven significant digits. For
            ' example, 1234567.89 is written as 1234567.875. The logged Value still shows the full
            ' Double.
            Return CBool(mDIWrapperCOM.Param_WriteValue_Single(pid, tstamp, CSng(value)))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0039", "Call to DI.Param_WriteValue_Single failed.", _
                ex.Message, "PID=" & PIDToStr(pid), "TStamp=" & tstamp.ToString(), "Value=" & CStr(value))
            Return False
        Finally
            'Process the call to DI.Param_WriteValue_Single()
            ProcessNewDIMessages()
        End Try
    End Function

    ''' <summary>
    ''' Writes a Termite Decimal value to the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="tstamp">The time stamp.</param>
    ''' <param name="value">The value to be written.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Public Function Param_WriteValue_TermiteDecimal(ByVal pid As Integer, _
                                    ByVal tstamp As DateTime, _
                                    ByVal value As TermiteDecimal _
                                    ) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If Me.mDIWrapperCOM Is Nothing Then Return False


        'If it's a null, then write a null
        If value.IsNull Then
            Try
                Return CBool(mDIWrapperCOM.Param_WriteValue_Null(pid, tstamp))
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0040", "Call to DI.Param_WriteValue_Null failed.", _
                    ex.Message, "PID=" & PIDToStr(pid), "TStamp=" & tstamp.ToString(), "Value=" & value.ToString)
                Return False
            Finally
                'Process the call to DI.Param_WriteValue_Null()
                ProcessNewDIMessages()
            End Try
        End If

        ' Non-null values go through Param_WriteValue_Double and are narrowed to Single before
        ' writing. Null values never get here, because every path through the Try above returns.
        Return Param_WriteValue_Double(pid, tstamp, Convert.ToDouble(value.Value))
    End Function

    ''' <summary>
    ''' Writes a string value to the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="tstamp">The time stamp.</param>
    ''' <param name="value">The value to be written.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Param_WriteValue_String(ByVal pid As Integer, _
                                    ByVal tstamp As DateTime, _
                                    ByVal value As String _
                                    ) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If Me.mDIWrapperCOM Is Nothing Then Return False

        Try
            Return CBool(mDIWrapperCOM.Param_WriteValue_String(pid, tstamp, value))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0041", "Call to DI.Param_WriteValue_String failed.", _
                ex.Message, "PID=" & PIDToStr(pid), "TStamp=" & tstamp.ToString(), "Value=" & value)
            Return False
        Finally
            'Process the call to DI.Param_WriteValue_String()
            ProcessNewDIMessages()
        End Try
    End Function


    ''' <summary>
    ''' Writes a null value and a MC to the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="tstamp">The time stamp.</param>
    ''' <param name="mc">The monitor code to be written.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Param_WriteVMC_Null(ByVal pid As Integer, _
                                              ByVal tstamp As DateTime, _
                                              ByVal mc As MCFunctions.MCEnum _
                                              ) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If Me.mDIWrapperCOM Is Nothing Then Return False

        Try
            Return CBool(mDIWrapperCOM.Param_WriteVMC_Null(pid, tstamp, mc))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0042", "Call to DI.Param_WriteVMC_Null failed.", _
                ex.Message, "PID=" & PIDToStr(pid), "TStamp=" & tstamp.ToString(), "MC=" & CStr(CInt(mc)))
            Return False
        Finally
            'Process the call to DI.Param_WriteVMC_Null()
            ProcessNewDIMessages()
        End Try
    End Function


    ''' <summary>
    ''' Writes a integer value and a MC to the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="tstamp">The time stamp.</param>
    ''' <param name="value">The value to be written.</param>
    ''' <param name="mc">The monitor code to be written.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Param_WriteVMC_Integer(ByVal pid As Integer, _
                                     ByVal tstamp As DateTime, _
                                     ByVal value As Integer, _
                                     ByVal mc As MCFunctions.MCEnum _
                                     ) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If Me.mDIWrapperCOM Is Nothing Then Return False

        Try
            Return CBool(mDIWrapperCOM.Param_WriteVMC_Integer(pid, tstamp, value, mc))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0043", "Call to DI.Param_WriteVMC_Integer failed.", _
                ex.Message, "PID=" & PIDToStr(pid), "TStamp=" & tstamp.ToString(), _
                "Value=" & CStr(value), "MC=" & CStr(CInt(mc)))
            Return False
        Finally
            'Process the call to DI.Param_WriteVMC_Integer()
            ProcessNewDIMessages()
        End Try
    End Function


    ''' <summary>
    ''' Writes a real value and a MC to the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="tstamp">The time stamp.</param>
    ''' <param name="value">The value to be written.</param>
    ''' <param name="mc">The monitor code to be written.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Public Function Param_WriteVMC_Real(ByVal pid As Integer, _
                                     ByVal tstamp As DateTime, _
                                     ByVal value As Double, _
                                     ByVal mc As MCFunctions.MCEnum _
                                     ) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If Me.mDIWrapperCOM Is Nothing Then Return False

        Try
            ' This is the same narrowing as in Param_WriteValue_Double, so the value reaches the
            ' COM side as a Single.
            Return CBool(mDIWrapperCOM.Param_WriteVMC_Single(pid, tstamp, CSng(value), mc))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0044", "Call to DI.Param_WriteVMC_Single failed.", _
                ex.Message, "PID=" & PIDToStr(pid), "TStamp=" & tstamp.ToString(), _
                "Value=" & CStr(value), "MC=" & CStr(CInt(mc)))
            Return False
        Finally
            'Process the call to DI.Param_WriteVMC_Single()
            ProcessNewDIMessages()
        End Try
    End Function


    ''' <summary>
    ''' Writes a string value and a MC to the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="tstamp">The time stamp.</param>
    ''' <param name="value">The value to be written.</param>
    ''' <param name="mc">The monitor code to be written.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Param_WriteVMC_String(ByVal pid As Integer, _
                                     ByVal tstamp As DateTime, _
                                     ByVal value As String, _
                                     ByVal mc As MCFunctions.MCEnum _
                                     ) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If Me.mDIWrapperCOM Is Nothing Then Return False

        Try
            Return CBool(mDIWrapperCOM.Param_WriteVMC_String(pid, tstamp, value, mc))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0045", "Call to DI.Param_WriteVMC_String failed.", _
                ex.Message, "PID=" & PIDToStr(pid), "TStamp=" & tstamp.ToString(), _
                "Value=" & value.ToString(), "MC=" & CStr(CInt(mc)))
            Return False
        Finally
            'Process the call to DI.Param_WriteVMC_String()
            ProcessNewDIMessages()
        End Try
    End Function


    ''' <summary>
    ''' Writes a DPA to the database.
    ''' </summary>
    ''' <param name="pid">The PID.</param>
    ''' <param name="dpaData">The data to be written.</param>
    ''' <param name="dpaWriteFlags">Determines what part of the data is written.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function Param_WriteValues(ByVal pid As Integer, ByVal dpaData As IDPA, Optional ByVal dpaWriteFlags As IDPA = Nothing) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return False
        ' A Nothing DPA writes nothing and reports False without raising a message.
        If dpaData Is Nothing Then Return False

        Dim interval_type As String
        Select Case dpaData.Interval.IntervalType
            ' These are the VB6 DateAdd interval letters, with "n" for minutes. Any other interval
            ' type, such as days, is refused before anything is sent.
            Case DateInterval.Second : interval_type = "s"
            Case DateInterval.Minute : interval_type = "n"
            Case DateInterval.Hour : interval_type = "h"
            Case Else
                MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0046", "Can't convert IntervalType to VB6 equivalent.", _
                "PID=" & PIDToStr(pid), "PeriodStart=" & dpaData.BeginDate.ToString, "Count=" & CStr(dpaData.Count), "Interval=" & dpaData.Interval.ToString)
                Return False
        End Select

        ' The capacity is only a starting size. The builder grows if the entries run longer.
        Dim strArray As New Text.StringBuilder(dpaData.Count * 6)   'Assume about 5 characters per entry
        ' Entries that send no MC keep the default 0 here. Their flags entry then lacks the MCOnly
        ' bit.
        Dim mcs(dpaData.Count - 1) As Integer
        Dim flags(dpaData.Count - 1) As Integer

        For i As Integer = 0 To dpaData.Count - 1
            ' Entries are separated by tabs and matched by position. A field is appended even when
            ' it stays empty, so field i in the string always lines up with mcs(i) and flags(i).
            ' Values 1.5, Nothing, 2 give "1.5<tab><tab>2". A value whose text holds a tab would
            ' shift every later field.
            If i > 0 Then strArray.Append(vbTab)
            Dim data As Object
            If dpaWriteFlags Is Nothing Then
                'No DI flags, so just act like before, assume value and MC

                data = dpaData.GetValue(i)
                If data IsNot Nothing Then
                    strArray.Append(data.ToString)
                End If

                ' Without write flags, a value that carries an MC is sent as Both and any other
                ' value as ValueOnly. A Nothing value is not an IMonitorCode, so it goes as
                ' ValueOnly with an empty field.
                If TypeOf (data) Is IMonitorCode Then
                    mcs(i) = CInt((CType(data, IMonitorCode)).MC)
                    flags(i) = CInt(DIWrapper.WriteFlagsEnum.Both)
                Else
                    flags(i) = CInt(DIWrapper.WriteFlagsEnum.ValueOnly)
                End If
            Else
                'DI Flags exist in the DPA.  Use them.
                data = dpaData.GetValue(i)
                ' dpaWriteFlags must hold at least dpaData.Count entries. Each entry must convert
                ' to an Integer that is a WriteFlagsEnum value.
                Dim writeFlags As DIWrapper.WriteFlagsEnum = CType(CInt(dpaWriteFlags.GetValue(i)), DIWrapper.WriteFlagsEnum)
                If Not TypeOf (data) Is IMonitorCode Then
                    ' Or followed by Xor clears the MCOnly bit whatever its state. Both (3)
                    ' becomes ValueOnly (1), MCOnly (2) becomes None (0), and ValueOnly or None
                    ' stay as they are. A value without an MC can therefore never ask for an MC
                    ' write.
                    writeFlags = CType(writeFlags Or DIWrapper.WriteFlagsEnum.MCOnly, DIWrapper.WriteFlagsEnum) Xor DIWrapper.WriteFlagsEnum.MCOnly
                End If

                flags(i) = CType(writeFlags, Integer)

                ' With flag None only the separator above is written, which leaves an empty field
                ' at this position.
                If writeFlags = DIWrapper.WriteFlagsEnum.Both OrElse writeFlags = DIWrapper.WriteFlagsEnum.ValueOnly Then
                    If data IsNot Nothing Then
                        strArray.Append(data.ToString)
                    End If
                End If

                If writeFlags = DIWrapper.WriteFlagsEnum.Both OrElse writeFlags = DIWrapper.WriteFlagsEnum.MCOnly Then
                    mcs(i) = CType(CType(data, IMonitorCode).MC, Integer)
                End If
            End If
        Next i

        Try
            'Arrays of Nothing convert to Nothing Byref arrays.  Empty arrays are xlated to Empty byref arrays.
            Return CBool(mDIWrapperCOM.Param_WriteValues( _
                pid, _
                dpaData.BeginDate, _
                dpaData.Count, _
                interval_type, _
                dpaData.Interval.IntervalLength, _
                strArray.ToString, _
                mcs, _
                flags))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0047", "Call to DI.Param_WriteValues failed.", _
                ex.Message, "PID=" & PIDToStr(pid), "PeriodStart=" & dpaData.BeginDate.ToString, "Count=" & CStr(dpaData.Count))
            Return False
        Finally
            'Process the call to DI.Param_WriteValues()
            ProcessNewDIMessages()
        End Try
    End Function


    ''' <summary>
    ''' Flushes all data written to PIDs.
    ''' </summary>
    ''' <remarks>
    ''' If an exception happens, the error is reported and the flush is assumed to have failed.
    ''' </remarks>
    Public Sub Params_FlushCache()
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If Me.mDIWrapperCOM Is Nothing Then Return

        Try
            mDIWrapperCOM.Params_FlushCache()
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0048", "Call to DI.Params_FlushCache failed.", ex.Message)
        Finally
            'Process the call to DI.Params_FlushCache()
            ProcessNewDIMessages()
        End Try
    End Sub


    ''' <summary>
    ''' Gets the Cedar system name for the unit having a particular PID component or unit number.
    ''' </summary>
    ''' <param name="pidOrUnit">The unit number or a pid.</param>
    ''' <returns>The Cedar unit name.  Returns the empty string on an error or non-existent unit number.</returns>
    ''' <remarks></remarks>
    Public Function Utils_GetUnitName(ByVal pidOrUnit As Integer) As String
        ' A value that IsPID accepts is first reduced to its unit part, so a PID and its bare unit
        ' number give the same result.
        If IsPID(pidOrUnit) Then
            pidOrUnit = GetPIDPart(pidOrUnit, PIDPartEnum.PIDPart_Unit)
        End If

        ' mUnitNames is indexed by unit number. Nothing (after a failed load) and out-of-range
        ' numbers both give "".
        If mUnitNames Is Nothing OrElse pidOrUnit < mUnitNames.GetLowerBound(0) OrElse pidOrUnit > mUnitNames.GetUpperBound(0) Then
            Return ""
        Else
            Return mUnitNames(pidOrUnit)
        End If
    End Function


    ''' <summary>
    ''' Given a PID or the unit number component of a pid, gets the ORIS code for the unit.
    ''' </summary>
    ''' <param name="pidOrUnit">Either a unit number or a PID.</param>
    ''' <returns>The ORIS code of the unit, or the empty string if the operation could not be done.</returns>
    ''' <remarks></remarks>
    Public Function Utils_GetORISCodeForCedarUnit(ByVal pidOrUnit As Integer) As String
        If IsPID(pidOrUnit) Then
            pidOrUnit = GetPIDPart(pidOrUnit, PIDPartEnum.PIDPart_Unit)
        End If

        ' This uses the same unit-number indexing as mUnitNames.
        If mORISCodes Is Nothing OrElse pidOrUnit < mORISCodes.GetLowerBound(0) OrElse pidOrUnit > mORISCodes.GetUpperBound(0) Then
            Return ""
        Else
            Return mORISCodes(pidOrUnit)
        End If
    End Function


    ''' <summary>
    ''' Given an ORIS code, determines whether this ORIS code is cataloged in the 
    ''' Cedar mater configuration database.
    ''' </summary>
    ''' <param name="oris">The ORIS code.</param>
    ''' <returns>True if the ORIS code is cataloged in cedmaster.mdb, false otherwise.</returns>
    ''' <remarks>
    ''' Returns false if the DI COM wrapper was not initialized correctly.
    ''' </remarks>
    Public Function Utils_IsORISCodeDefinedInCedar(ByVal oris As Integer) As Boolean
        ' The array is Nothing after a failed load, so the answer is False rather than an error.
        If mORISCodes Is Nothing Then Return False

        For idx As Integer = mORISCodes.GetLowerBound(0) To mORISCodes.GetUpperBound(0)
            ' Values are compared as numbers, so a stored "01234" matches 1234. Each entry must be
            ' numeric text, because CDbl throws on anything else and nothing here catches it.
            If oris = CDbl(mORISCodes(idx)) Then
                Return True
            End If
        Next idx

        Return False
    End Function


    ''' <summary>
    ''' Given a PID or the unit number component of a pid, gets the EDR Unit ID for the unit.
    ''' </summary>
    ''' <param name="pidOrUnit">Either a unit number or a PID.</param>
    ''' <returns>The EDR Unit ID of the unit, or the empty string if the operation could not be done.</returns>
    ''' <remarks></remarks>
    Public Function Utils_GetEDRUnitIDForCedarUnit(ByVal pidOrUnit As Integer) As String
        If IsPID(pidOrUnit) Then
            pidOrUnit = GetPIDPart(pidOrUnit, PIDPartEnum.PIDPart_Unit)
        End If

        ' Same unit-number indexing as mUnitNames. The stored IDs are already trimmed.
        If mEDRUnitIDs Is Nothing OrElse pidOrUnit < mEDRUnitIDs.GetLowerBound(0) OrElse pidOrUnit > mEDRUnitIDs.GetUpperBound(0) Then
            Return ""
        Else
            Return mEDRUnitIDs(pidOrUnit)
        End If
    End Function


    ''' <summary>
    ''' Determines whether an EDR Unit ID exists in cedmaster.mdb.
    ''' </summary>
    ''' <param name="unitID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Utils_IsUnitIDDefinedInCedar(ByVal unitID As String) As Boolean
        If mEDRUnitIDs Is Nothing Then Return False

        For idx As Integer = mEDRUnitIDs.GetLowerBound(0) To mEDRUnitIDs.GetUpperBound(0)
            ' This is a plain String "=" comparison. Stored IDs were trimmed at load, so the
            ' caller's unitID must be trimmed too.
            If unitID = mEDRUnitIDs(idx) Then
                Return True
            End If
        Next idx

        Return False
    End Function


    ''' <summary>
    ''' Gets the long name of the Monitor Code.
    ''' </summary>
    ''' <param name="mc">The MC.</param>
    ''' <returns>The long MC name.  Returns the empty string if the MC is not catalogued in the master config database.</returns>
    ''' <remarks></remarks>
    Public Function Utils_GetLongMCName(ByVal mc As MCFunctions.MCEnum) As String
        ' Indexed by MC enum value. Slots that are not monitor codes were blanked at load, so they
        ' also give "".
        If mLongMCNames Is Nothing OrElse CInt(mc) < mLongMCNames.GetLowerBound(0) OrElse CInt(mc) > mLongMCNames.GetUpperBound(0) Then
            Return ""
        Else
            Return mLongMCNames(CInt(mc))
        End If
    End Function


    ''' <summary>
    ''' Gets the list of long MC names found in cedmaster.mdb.
    ''' </summary>
    ''' <returns>The list of names.</returns>
    ''' <remarks></remarks>
    Public Function Utils_GetListOfLongMCNames() As String()
        If mLongMCNames Is Nothing Then Return New String() {}
        ' Clone hands out a copy, so callers cannot change the cached names.
        Return CType(mLongMCNames.Clone, String())
    End Function


    ''' <summary>
    ''' Gets the short name of the Monitor Code.
    ''' </summary>
    ''' <param name="mc">The MC.</param>
    ''' <returns>The short MC name.  Returns the empty string if the MC is not catalogued in the master config database.</returns>
    ''' <remarks></remarks>
    Public Function Utils_GetShortMCName(ByVal mc As MCFunctions.MCEnum) As String
        If mShortMCNames Is Nothing OrElse CInt(mc) < mShortMCNames.GetLowerBound(0) OrElse CInt(mc) > mShortMCNames.GetUpperBound(0) Then
            Return ""
        Else
            Return mShortMCNames(CInt(mc))
        End If
    End Function


    ''' <summary>
    ''' Gets the long name of the Process Code.
    ''' </summary>
    ''' <param name="pc">The PC.</param>
    ''' <returns>The long PC name.  Returns the empty string if the PC is not catalogued in the master config database.</returns>
    ''' <remarks></remarks>
    Public Function Utils_GetLongPCName(ByVal pc As PCFunctions.PCEnum) As String
        ' Indexed by PC enum value. Slots that are not process codes were blanked at load.
        If mLongPCNames Is Nothing OrElse CInt(pc) < mLongPCNames.GetLowerBound(0) OrElse CInt(pc) > mLongPCNames.GetUpperBound(0) Then
            Return ""
        Else
            Return mLongPCNames(CInt(pc))
        End If
    End Function


    ''' <summary>
    ''' Gets the short name of the Process Code.
    ''' </summary>
    ''' <param name="pc">The PC.</param>
    ''' <returns>The short PC name.  Returns the empty string if the PC is not catalogued in the master config database.</returns>
    ''' <remarks></remarks>
    Public Function Utils_GetShortPCName(ByVal pc As PCFunctions.PCEnum) As String
        If mShortPCNames Is Nothing OrElse CInt(pc) < mShortPCNames.GetLowerBound(0) OrElse CInt(pc) > mShortPCNames.GetUpperBound(0) Then
            Return ""
        Else
            Return mShortPCNames(CInt(pc))
        End If
    End Function


    ''' <summary>
    ''' Gets a list of Startup PCs as established during initialization.
    ''' </summary>
    Public ReadOnly Property Utils_MATSStartupCodes() As List(Of Integer)
        Get
            ' This returns the live list, not a copy. A caller that changes it changes what this
            ' instance reports.
            Return mMATSStartupPCs
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of Shutdown PC as established during initialization.
    ''' </summary>
    Public ReadOnly Property Utils_MATSShutdownCodes() As List(Of Integer)
        Get
            ' This returns the live list, not a copy, like Utils_MATSStartupCodes.
            Return mMATSShutdownPCs
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of PIDs of a particular type Related to another PID.
    ''' </summary>
    ''' <param name="ParamRelationship">The type of Relationship between 2 parameters (see <see cref="ParamRelationshipEnum"/>).</param>
    ''' <returns>An array of PIDs.  Returns Nothing in case of an error.</returns>
    Public Function GetListOfRelationshipPIDs(ByVal ParamRelationship As ParamRelationshipEnum) As Integer()
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If
        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim listOfPIDs As String
        Try
            ' ParamRelationship is passed to COM as its enum value, and the result is parsed like
            ' the other PID lists.
            listOfPIDs = CStr(mDIWrapperCOM.GetListOfRelationshipPIDs(ParamRelationship))
            Return TranslateStringListIntoIntegerArray(listOfPIDs)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0049", "Can't get GetListOfRelationshipPIDs.", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets a list of BreezeECMPS records.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBreezeRecords() As List(Of BreezeECMPSRecordWrapper)
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim BreezeRecords As New List(Of BreezeECMPSRecordWrapper)
        Dim RecHolderObject As Object

        Try
            RecHolderObject = mDIWrapperCOM.GetBreezeRecords

            ' Rules for record lists: Nothing only when there is no COM object or the call threw.
            ' A Nothing, non-array or zero-length result becomes an empty list; UBound is below
            ' LBound for zero length. Nothing elements are skipped.
            If RecHolderObject IsNot Nothing AndAlso IsArray(RecHolderObject) AndAlso UBound(RecHolderObject) >= LBound(RecHolderObject) Then
                For Each breezeRecObj In CType(RecHolderObject, IEnumerable)
                    If breezeRecObj IsNot Nothing Then
                        BreezeRecords.Add(New BreezeECMPSRecordWrapper(breezeRecObj))
                    End If
                Next 'Load
            End If

            Return BreezeRecords

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0183", "Can't get BreezeECMPS records.", ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Gets a list of Linearity records for Breeze.
    ''' </summary>
    ''' <param name="dtmStart"></param>
    ''' <param name="dtmEnd"></param>
    ''' <param name="intPIDs"></param>
    ''' <param name="strCIDs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLinearityTestsForBreeze(ByVal dtmStart As Date, ByVal dtmEnd As Date, ByVal intPIDs As List(Of Integer), ByVal strCIDs As List(Of String)) As List(Of CGALinRecordWrapper)
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim tests As New List(Of CGALinRecordWrapper)

        Dim LocalPids As List(Of Integer)
        Dim LocalCIDs As List(Of String)
        Dim TestObject As Object

        ' Nothing lists become empty lists, so COM always receives arrays. ToArray sends a copy,
        ' so the caller's lists are not touched by the call.
        If intPIDs IsNot Nothing Then LocalPids = intPIDs Else LocalPids = New List(Of Integer)
        If strCIDs IsNot Nothing Then LocalCIDs = strCIDs Else LocalCIDs = New List(Of String)

        Try
            'since this is an array function, the third parameter, which is passed by reference as an Array
            'object, comes back as a simple object (supported for backwards compatibility.
            TestObject = mDIWrapperCOM.GetLinearityTestsForBreeze(dtmStart, dtmEnd, LocalPids.ToArray, LocalCIDs.ToArray)

            'Load up the collection with the returned records
            If TestObject IsNot Nothing AndAlso IsArray(TestObject) AndAlso UBound(TestObject) >= LBound(TestObject) Then
                For Each cgaLinObj In CType(TestObject, IEnumerable)
                    If cgaLinObj IsNot Nothing Then
                        tests.Add(New CGALinRecordWrapper(cgaLinObj))
                    End If
                Next 'Load
            End If

            Return tests

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0184", "Can't get Linearity records.", ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Gets a list of DailyQA records for Breeze.
    ''' </summary>
    ''' <param name="dtmStart"></param>
    ''' <param name="dtmEnd"></param>
    ''' <param name="intPIDs"></param>
    ''' <param name="strCIDs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDailyQATestsForBreeze(ByVal dtmStart As Date, ByVal dtmEnd As Date, ByVal intPIDs As List(Of Integer), ByVal strCIDs As List(Of String)) As List(Of DailyQARecordWrapper)
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim tests As New List(Of DailyQARecordWrapper)

        Dim LocalPids As List(Of Integer)
        Dim LocalCIDs As List(Of String)
        Dim TestObject As Object

        ' Nothing lists become empty lists, so COM always receives arrays, as in
        ' GetLinearityTestsForBreeze.
        If intPIDs IsNot Nothing Then LocalPids = intPIDs Else LocalPids = New List(Of Integer)
        If strCIDs IsNot Nothing Then LocalCIDs = strCIDs Else LocalCIDs = New List(Of String)

        Try
            'since this is an array function, the third parameter, which is passed by reference as an Array
            'object, comes back as a simple object (supported for backwards compatibility.
            TestObject = mDIWrapperCOM.GetDailyQATestsForBreeze(dtmStart, dtmEnd, LocalPids.ToArray, LocalCIDs.ToArray)

            'Load up the collection with the returned records
            If TestObject IsNot Nothing AndAlso IsArray(TestObject) AndAlso UBound(TestObject) >= LBound(TestObject) Then
                For Each dailyQAObj In CType(TestObject, IEnumerable)
                    If dailyQAObj IsNot Nothing Then
                        tests.Add(New DailyQARecordWrapper(dailyQAObj))
                    End If
                Next 'Load
            End If

            Return tests

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, _
                        "CCAXB-0185", _
                        "Can't get Daily QA records.", _
                        ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sends a linearity test data structure to the data database
    ''' </summary>
    ''' <param name="test"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveCGALin(ByVal test As CGALinRecordWrapper) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        ' In a Boolean function Return Nothing yields False. A failed setup therefore reports the
        ' same result as a failed save.
        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim retValue As Boolean = False

        Try
            ' A Nothing test makes this member access throw. The handler below reports it and
            ' returns False.
            retValue = CBool(mDIWrapperCOM.SaveCGALin(test.mcomCGALinWrapper))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0186", "Can't save Linearity test.", ex.Message)
            retValue = False
        End Try

        Return retValue
    End Function

    ''' <summary>
    ''' sends a DailyQATest record to the data database.
    ''' </summary>
    ''' <param name="test"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveDailyQA(ByVal test As DailyQARecordWrapper) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        ' Return Nothing here yields False, the same result as a failed save.
        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim retValue As Boolean = False

        Try
            ' A Nothing test throws on this member access. The handler below reports it and
            ' returns False.
            retValue = CBool(mDIWrapperCOM.SaveDailyQATest(test.mcomDailyQAWrapper))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0187", "Can't save Daily QA test.", ex.Message)
            retValue = False
        End Try

        Return retValue
    End Function

    ''' <summary>
    ''' LongTerm and ShortTerm choose which COM data-point query GetDataPoints calls.
    ''' </summary>
    Public Enum DataPointTableEnum
        LongTerm = 0
        ShortTerm = 1
        MAIN_TABLE = LongTerm
        ST_TABLE = ShortTerm
        DataPointInLTA = LongTerm
        DataPointInMIN = ShortTerm
    End Enum

    ''' <summary>
    ''' These flags are bits. Both is ValueOnly Or MCOnly (1 Or 2 = 3), and the masking in
    ''' Param_WriteValues depends on that layout.
    ''' </summary>
    Public Enum WriteFlagsEnum
        None = 0
        ValueOnly = 1
        MCOnly = 2
        Both = 3
        ValueEdit = ValueOnly
        MCEdit = MCOnly
    End Enum

    ''' <summary>
    ''' Given a DailyQARecordWrapper, deletes its injection record(s) for the given injection level.
    ''' </summary>
    ''' <param name="test"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteDailyQAInjection(ByVal test As DailyQARecordWrapper, ByVal injLvl As DailyQARecordWrapper.InjectionLevelEnum) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return False

        ' A Nothing test returns False without a message.
        If test Is Nothing Then Return False

        Dim retValue As Boolean = False

        Try
            ' An injLvl other than Zero, Upscale or NA calls nothing and leaves retValue False.
            Select Case injLvl
                Case DailyQARecordWrapper.InjectionLevelEnum.Zero
                    retValue = CBool(mDIWrapperCOM.DeleteCalInjection(test.mcomDailyQAWrapper.ZeroInjectionRecord))

                Case DailyQARecordWrapper.InjectionLevelEnum.Upscale
                    retValue = CBool(mDIWrapperCOM.DeleteCalInjection(test.mcomDailyQAWrapper.UpscaleInjectionRecord))

                ' NA deletes whichever injection records are present. With neither present there
                ' is nothing to delete, and the call counts as a success.
                Case DailyQARecordWrapper.InjectionLevelEnum.NA
                    'If there is a Zerop AND Upscale injection, delete the list
                    If test.mcomDailyQAWrapper.ZeroInjectionRecord IsNot Nothing AndAlso _
                                test.mcomDailyQAWrapper.UpscaleInjectionRecord IsNot Nothing Then
                        'Deleting both r level injections
                        retValue = CBool(mDIWrapperCOM.DeleteCalInjection(test.mcomDailyQAWrapper.ZeroInjectionRecord) _
                                    And mDIWrapperCOM.DeleteCalInjection(test.mcomDailyQAWrapper.UpscaleInjectionRecord))

                        'If there is a Zero injection, delete the Zero injection
                    ElseIf test.mcomDailyQAWrapper.ZeroInjectionRecord IsNot Nothing Then
                        retValue = CBool(mDIWrapperCOM.DeleteCalInjection(test.mcomDailyQAWrapper.ZeroInjectionRecord))

                        'If there is an Upscale injection, delete the Upscale injection
                    ElseIf test.mcomDailyQAWrapper.UpScaleInjectionRecord IsNot Nothing Then
                        retValue = CBool(mDIWrapperCOM.DeleteCalInjection(test.mcomDailyQAWrapper.UpscaleInjectionRecord))

                        'If there are no injections, return true
                    Else
                        retValue = True

                    End If

            End Select

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0188", "Can't delete Daily QA injection.", ex.Message)
            retValue = False
        End Try

        Return retValue

    End Function

    ''' <summary>
    ''' Builds a new QA Test Wrapper from the calling parameters
    ''' </summary>
    ''' <param name="intTagID"></param>
    ''' <param name="intSourceTagID"></param>
    ''' <param name="strParameter"></param>
    ''' <param name="strSpanScale"></param>
    ''' <param name="strTestType"></param>
    ''' <param name="dtmStartTStamp"></param>
    ''' <param name="dtmEndTStamp"></param>
    ''' <param name="strTestResult"></param>
    ''' <param name="strTestInfo"></param>
    Public Function CreateQATest(ByVal intTagID As Integer, ByVal intSourceTagID As Integer?, ByVal strParameter As String, _
                                    ByVal strSpanScale As String, ByVal strTestType As String, ByVal dtmStartTStamp As Date?, _
                                    ByVal dtmEndTStamp As Date?, ByVal strTestResult As String, ByVal strTestInfo As String) As QARecordWrapper


        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim qaTest As QARecordWrapper = Nothing
        Dim objCreatedQARecord As Object = Nothing
        ' An omitted source tag is sent as 0.
        Dim intLocalSourceTag As Integer = 0
        ' Date.FromOADate(0), the OLE Automation zero date, marks an omitted timestamp. A caller
        ' passing that exact date cannot be told apart from one passing Nothing.
        Dim dtmLocalStartTStamp As Date = Date.FromOADate(0)
        Dim dtmLocalEndTStamp As Date = Date.FromOADate(0)

        'Process the optional parameters
        If intSourceTagID IsNot Nothing Then intLocalSourceTag = intSourceTagID
        If dtmStartTStamp IsNot Nothing Then dtmLocalStartTStamp = dtmStartTStamp
        If dtmEndTStamp IsNot Nothing Then dtmLocalEndTStamp = dtmEndTStamp

        Try
            objCreatedQARecord = mDIWrapperCOM.CreateQATest(intTagID, intLocalSourceTag, strParameter, _
                                        strSpanScale, strTestType, dtmLocalStartTStamp, _
                                         dtmLocalEndTStamp, strTestResult, strTestInfo)
            ' A Nothing result from COM gives Nothing without a message, unlike a thrown error.
            If objCreatedQARecord IsNot Nothing Then
                qaTest = New QARecordWrapper(objCreatedQARecord)
            Else
                qaTest = Nothing
            End If

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, _
                                        "CCAXB-0209", _
                                        "Can't create QA Test.", _
                                        ex.Message)
            qaTest = Nothing

        End Try

        Return qaTest

    End Function

    ''' <summary>
    ''' Deletes the indicated QARecord from the data database.
    ''' </summary>
    ''' <param name="test"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteQATest(ByVal test As QARecordWrapper) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return False

        ' A Nothing test returns False without a message.
        If test Is Nothing Then Return False

        Dim retValue As Boolean = False

        Try
            retValue = CBool(mDIWrapperCOM.DeleteQATest(test.mcomQAWrapper))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0210", "Can't delete QA test.", ex.Message)
            retValue = False
        End Try

        Return retValue
    End Function

    ''' <summary>
    ''' Sends a QATest record to the data database
    ''' </summary>
    ''' <param name="test"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveQATest(ByVal test As QARecordWrapper) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        ' Return Nothing here yields False.
        If mDIWrapperCOM Is Nothing Then Return Nothing

        If test Is Nothing Then Return False

        Dim retValue As Boolean = False

        Try
            retValue = CBool(mDIWrapperCOM.SaveQATest(test.mcomQAWrapper))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0211", "Can't save QA test.", ex.Message)
            retValue = False
        End Try

        Return retValue
    End Function

    ''' <summary>
    ''' Gets a list of QARecordWrappers.
    ''' </summary>
    ''' <param name="dtmStartTStamp"></param>
    ''' <param name="dtmEndTStamp"></param>
    ''' <param name="strTestType"></param>
    ''' <param name="intTagIDs"></param>
    ''' <param name="intSourceTagIDs"></param>
    ''' <param name="strParameter"></param>
    ''' <param name="strSpanScale"></param>
    ''' <param name="strResult"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetQATests(ByVal dtmStartTStamp As Date?, ByVal dtmEndTStamp As Date?, _
                                     ByVal strTestType As String, _
                                     ByVal intTagIDs As List(Of Integer), _
                                     ByVal intSourceTagIDs As List(Of Integer), _
                                     ByVal strParameter As String, _
                                     ByVal strSpanScale As String, _
                                     ByVal strResult As String) As List(Of QARecordWrapper)

        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim tests As New List(Of QARecordWrapper)

        Dim LocalTagList As List(Of Integer)
        Dim LocalSourceTagIDList As List(Of Integer)
        Dim LocalStartTStamp As Date
        Dim LocalEndTStamp As Date
        Dim TestObject As Object

        ' Nothing tag lists become empty arrays for COM.
        If intTagIDs IsNot Nothing Then LocalTagList = intTagIDs Else LocalTagList = New List(Of Integer)
        If intSourceTagIDs IsNot Nothing Then LocalSourceTagIDList = intSourceTagIDs Else LocalSourceTagIDList = New List(Of Integer)

        ' Omitted timestamps are marked with the OLE Automation zero date, as in CreateQATest.
        LocalStartTStamp = Date.FromOADate(0)
        LocalEndTStamp = Date.FromOADate(0)
        If dtmStartTStamp IsNot Nothing Then LocalStartTStamp = dtmStartTStamp
        If dtmEndTStamp IsNot Nothing Then LocalEndTStamp = dtmEndTStamp

        Try
            'since this is an array function, the third parameter, which is passed by reference as an Array
            'object, comes back as a simple object (supported for backwards compatibility.
            TestObject = mDIWrapperCOM.GetQATests( _
                                        LocalStartTStamp, _
                                        LocalEndTStamp, _
                                        strTestType, _
                                        LocalTagList.ToArray, _
                                        LocalSourceTagIDList.ToArray, _
                                        strParameter, _
                                        strSpanScale, _
                                        strResult)

            'Load up the collection with the returned QA tests
            If TestObject IsNot Nothing AndAlso IsArray(TestObject) AndAlso UBound(TestObject) >= LBound(TestObject) Then
                For Each qaLinObj In CType(TestObject, IEnumerable)
                    If qaLinObj IsNot Nothing Then
                        tests.Add(New QARecordWrapper(qaLinObj))
                    End If
                Next 'Load
            End If

            Return tests

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0212", "Can't get QA records.", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves an occurence record to the data database.
    ''' </summary>
    ''' <param name="test"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveOccurrence(ByVal test As OccurrenceRecordWrapper)
        ' The function is declared without As, so it returns Object and callers receive the
        ' Boolean boxed.
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return False

        If test Is Nothing Then Return False

        Dim retValue As Boolean = False

        Try
            retValue = CBool(mDIWrapperCOM.SaveOccurrence(test.mcomOccWrapper))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0213", "Can't save occurrence records.", ex.Message)
            retValue = False
        End Try

        Return retValue
    End Function

    ''' <summary>
    ''' Retrieves a List of Occurence records from the data database
    ''' </summary>
    ''' <param name="dtmStartTStamp"></param>
    ''' <param name="dtmEndTStamp"></param>
    ''' <param name="blnShowDowntimes"></param>
    ''' <param name="blnShowExceedences"></param>
    ''' <param name="exclusionFilter"></param>
    ''' <param name="blnOrderByTag"></param>
    ''' <param name="intUnitTagList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetOccurrences(ByVal dtmStartTStamp As Date?, ByVal dtmEndTStamp As Date?, _
                                    ByVal blnShowDowntimes As Boolean, ByVal blnShowExceedences As Boolean, _
                                    ByVal exclusionFilter As OccurrenceExclusionRetrievalOptions, _
                                    ByVal blnOrderByTag As Boolean, ByVal intUnitTagList As List(Of Integer)) As List(Of OccurrenceRecordWrapper)

        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim occ As New List(Of OccurrenceRecordWrapper)

        Dim LocalUnitList As List(Of Integer)
        Dim LocalStartTStamp As Date
        Dim LocalEndTStamp As Date
        Dim intExclusionFilter As Integer
        Dim OccObject As Object

        If intUnitTagList IsNot Nothing Then LocalUnitList = intUnitTagList Else LocalUnitList = New List(Of Integer)

        ' Omitted timestamps are marked with the OLE Automation zero date, as in GetQATests.
        LocalStartTStamp = Date.FromOADate(0)
        LocalEndTStamp = Date.FromOADate(0)
        If dtmStartTStamp IsNot Nothing Then LocalStartTStamp = dtmStartTStamp
        If dtmEndTStamp IsNot Nothing Then LocalEndTStamp = dtmEndTStamp

        ' The exclusion filter is passed to COM as its Integer value.
        intExclusionFilter = CInt(exclusionFilter)

        Try
            'since this is an array function, the third parameter, which is passed by reference as an Array
            'object, comes back as a simple object (supported for backwards compatibility.
            OccObject = mDIWrapperCOM.GetOccurrences( _
                                        LocalStartTStamp, _
                                        LocalEndTStamp, _
                                        blnShowDowntimes, _
                                        blnShowExceedences, _
                                        intExclusionFilter, _
                                        blnOrderByTag, _
                                        LocalUnitList.ToArray)

            'Load up the collection with the returned occurrences
            If OccObject IsNot Nothing AndAlso IsArray(OccObject) AndAlso UBound(OccObject) >= LBound(OccObject) Then
                For Each occObj In CType(OccObject, IEnumerable)
                    If occObj IsNot Nothing Then
                        occ.Add(New OccurrenceRecordWrapper(occObj))
                    End If
                Next 'Load
            End If

            Return occ

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0214", "Can't get occurrence records.", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes a string to the database through the alarm class.
    ''' </summary>
    ''' <param name="tstamp"></param>
    ''' <param name="msg"></param>
    ''' <param name="category"></param>
    ''' <param name="severity"></param>
    ''' <param name="group"></param>
    ''' <param name="source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteMessageToAlarms(ByVal tstamp As Date, ByVal msg As String, ByVal category As String, _
                                       ByVal severity As C5AlarmSeverityEnum, ByVal group As String, ByVal source As String) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return False

        Dim retValue As Boolean = False

        Try
            ' The severity is passed to COM as its Integer value.
            Dim intSeverity As Integer = CInt(severity)

            retValue = CBool(mDIWrapperCOM.WriteStrToAlarm(tstamp, msg, category, intSeverity, group, source))
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0215", "Error in writing alarm.", ex.Message)
            retValue = False
        End Try

        Return retValue
    End Function


    ''' <summary>
    ''' Returns the AER2 records as wrappers, under the same list rules as GetBreezeRecords: Nothing
    ''' when there is no COM object or on an error, otherwise a possibly empty list.
    ''' </summary>
    Public Function GetAERRecords() As List(Of AER2RecordWrapper)
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim AERList As New List(Of AER2RecordWrapper)
        Dim RecHolderObject As Object

        Try
            RecHolderObject = mDIWrapperCOM.GetAER2Records

            If RecHolderObject IsNot Nothing AndAlso IsArray(RecHolderObject) AndAlso UBound(RecHolderObject) >= LBound(RecHolderObject) Then
                For Each aerObj In CType(RecHolderObject, IEnumerable)
                    If aerObj IsNot Nothing Then
                        AERList.Add(New AER2RecordWrapper(aerObj))
                    End If
                Next 'Load
            End If

            Return AERList

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0308", "Can't get AER records.", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Given a pid and an interval, get a range of data points
    ''' </summary>
    ''' <param name="tagID"></param>
    ''' <param name="intervalDef"></param>
    ''' <param name="first"></param>
    ''' <param name="last"></param>
    ''' <param name="table"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDataPoints(ByVal tagID As Integer, ByVal intervalDef As String, ByVal first As Date, ByVal last As Date, Optional ByVal table As DataPointTableEnum = DataPointTableEnum.LongTerm) As List(Of DataPointBasicWrapper)
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim DPList As New List(Of DataPointBasicWrapper)
        Dim RecHolderObject As Object

        Try
            RecHolderObject = Nothing

            ' A table value outside the enum calls nothing. RecHolderObject stays Nothing, and the
            ' result is an empty list.
            Select Case table
                Case DataPointTableEnum.LongTerm
                    RecHolderObject = mDIWrapperCOM.GetLongTermDataPoints(tagID, intervalDef, first, last)
                Case DataPointTableEnum.ShortTerm
                    RecHolderObject = mDIWrapperCOM.GetShortTermDataPoints(tagID, intervalDef, first, last)
            End Select

            If RecHolderObject IsNot Nothing AndAlso IsArray(RecHolderObject) AndAlso UBound(RecHolderObject) >= LBound(RecHolderObject) Then
                For Each dataPointObj In CType(RecHolderObject, IEnumerable)
                    If dataPointObj IsNot Nothing Then
                        DPList.Add(New DataPointBasicWrapper(dataPointObj))
                    End If
                Next 'Load
            End If

            Return DPList

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0309", "Can't get Data Points.", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the XValue of a data point back to a pid and interval, in the table GetDataPoints
    ''' reads it from.
    ''' </summary>
    ''' <returns>True if the point was written, False otherwise.</returns>
    Public Function UpdateDataPointXValue(ByVal dpb As DataPointBasicWrapper, ByVal tagID As Integer, ByVal intervalDef As String, Optional ByVal table As DataPointTableEnum = DataPointTableEnum.LongTerm) As Boolean
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing OrElse dpb Is Nothing Then Return False

        Try
            Select Case table
                Case DataPointTableEnum.LongTerm
                    Return CBool(mDIWrapperCOM.UpdateLongTermDataPointXValue(dpb.mcomDPSWrapper, tagID, intervalDef))
                Case DataPointTableEnum.ShortTerm
                    Return CBool(mDIWrapperCOM.UpdateShortTermDataPointXValue(dpb.mcomDPSWrapper, tagID, intervalDef))
            End Select
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0377", "Can't update Data Point.", ex.Message, "PID=" & PIDToStr(tagID))
        Finally
            ProcessNewDIMessages()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Creates a wrapper to a blank DataPointBasic Object for the given time stamp.
    ''' </summary>
    ''' <param name="tstamp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeDataPointBasic(ByVal tstamp As Date) As DataPointBasicWrapper
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return Nothing

        ' This call has no handler, so a COM exception here reaches the caller instead of being
        ' reported and turned into Nothing.
        Dim blankDPObject As Object = mDIWrapperCOM.MakeBlankDataPoint(tstamp)

        ' A Nothing from COM gives Nothing.
        If blankDPObject IsNot Nothing Then
            Return New DataPointBasicWrapper(blankDPObject)
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Gets a list of PADEPRecord
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPADEPRecords() As List(Of PADEPRecordWrapper)
        If mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        If mDIWrapperCOM Is Nothing Then Return Nothing

        Dim PADEPList As New List(Of PADEPRecordWrapper)
        Dim RecHolderObject As Object

        Try
            RecHolderObject = mDIWrapperCOM.GetPADEPRecords

            If RecHolderObject IsNot Nothing AndAlso IsArray(RecHolderObject) AndAlso UBound(RecHolderObject) >= LBound(RecHolderObject) Then
                For Each padepObj In CType(RecHolderObject, IEnumerable)
                    If padepObj IsNot Nothing Then
                        PADEPList.Add(New PADEPRecordWrapper(padepObj))
                    End If
                Next 'Load
            End If

            Return PADEPList

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.FatalError, "CCAXB-0311", "Can't get PADEP records.", ex.Message)
            Return Nothing
        End Try

    End Function

End Class
