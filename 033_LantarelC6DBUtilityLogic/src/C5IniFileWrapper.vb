''' <summary>
''' Loads Cedar configuration through a late-bound COM object and copies its DAHS identity, SQL
''' connection strings, computer names and directory paths into private fields that the read-only
''' properties return. ReadCedarIni must be called and return True first; until then every property
''' returns its type's default, 0 or Nothing. The read runs at most once per instance, so a later
''' call with a different dahsID does not change the selected DAHS.
''' </summary>
Public Class C5IniFileWrapper


    ''' <summary>
    ''' Copied from the COM object's DahsID after ChooseDahs, not from the dahsID argument.
    ''' </summary>
    Private mDahsID As Int64
    Private mSiteID As String
    Private mSqlConnectionString_Alarms As String
    Private mSqlConnectionString_Config As String
    Private mSqlConnectionString_Data As String
    Private mSqlConnectionString_DataShortTerm As String
    Private mSqlConnectionString_Realtime As String
    Private mCedarDir As String
    Private mDahsComputerName As String
    Private mDahsDescription As String
    Private mCedarLogsDir As String
    Private mLocalComputerName As String
    Private mPrimaryBackupDir As String
    Private mSecondaryBackupDir As String
    Private mCedarSystemDir As String
    Private mTempDir As String

    Function ReadCedarIni(Optional ByVal dahsID As Int64 = 0) As Boolean
        ' Static locals in an instance method keep their values between calls on the same object,
        ' so these flags record the first attempt for this instance only.
        Static HaveAttemptedOnce As Boolean = False
        Static FirstAttemptSucceeded As Boolean = False

        ' Later calls return what the first attempt returned, without reading again, and
        ' ignore dahsID.
        If HaveAttemptedOnce Then
            Return FirstAttemptSucceeded

        Else

            ' Set before the Try so that a first attempt which returns False or throws still
            ' counts; FirstAttemptSucceeded then stays False and no later call retries.
            HaveAttemptedOnce = True

            Try

                ' The object is created by ProgID and its members are resolved at run time, so a
                ' missing registration or member raises an exception that the Catch turns into
                ' False.
                Dim DahsIni As Object = CreateObject("C5Strings.DahsIniMain")

                With DahsIni
                    ' The file is read before ChooseDahs selects a DAHS; 0 is always passed here,
                    ' and dahsID goes only to ChooseDahs.
                    If Not .ReadCedarINI(0) Then
                        Return False
                    End If
                    If Not .ChooseDahs(dahsID) Then
                        Return False
                    End If
                    ' Fields are copied only after both calls succeed; an exception partway
                    ' through leaves earlier fields set and later ones at their defaults.
                    mDahsID = .DahsID
                    mSiteID = .SiteID
                    mSqlConnectionString_Alarms = .SqlConnectionString_Alarms
                    mSqlConnectionString_Config = .SqlConnectionString_Config
                    mSqlConnectionString_Data = .SqlConnectionString_Data
                    mSqlConnectionString_DataShortTerm = .SqlConnectionString_DataShortTerm
                    mSqlConnectionString_Realtime = .SqlConnectionString_Realtime
                    mCedarDir = .CedarDir
                    mDahsComputerName = .DahsComputerName
                    mDahsDescription = .DahsDescription
                    mCedarLogsDir = .CedarLogsDir
                    mLocalComputerName = .LocalComputerName
                    mPrimaryBackupDir = .PrimaryBackupDir
                    mSecondaryBackupDir = .SecondaryBackupDir
                    mCedarSystemDir = .CedarSystemDir
                    mTempDir = .TempDir

                End With

                ' The only place the cached result becomes True, reached after every field has
                ' been copied.
                FirstAttemptSucceeded = True

            Catch ex As Exception
                Return False
            End Try

        End If

        Return True

    End Function

    ''' <summary>
    ''' Each property returns the value copied by ReadCedarIni without reading again, so values stay
    ''' fixed for the life of the instance.
    ''' </summary>
    Public ReadOnly Property DahsID() As Int64
        Get
            Return mDahsID
        End Get
    End Property
    Public ReadOnly Property SiteID() As String
        Get
            Return mSiteID
        End Get
    End Property


    Public ReadOnly Property SqlConnectionString_Alarms() As String
        Get
            Return mSqlConnectionString_Alarms
        End Get
    End Property
    Public ReadOnly Property SqlConnectionString_Config() As String
        Get
            Return mSqlConnectionString_Config
        End Get
    End Property
    Public ReadOnly Property SqlConnectionString_Data() As String
        Get
            Return mSqlConnectionString_Data
        End Get
    End Property
    Public ReadOnly Property SqlConnectionString_DataShortTerm() As String
        Get
            Return mSqlConnectionString_DataShortTerm
        End Get
    End Property
    Public ReadOnly Property SqlConnectionString_Realtime() As String
        Get
            Return mSqlConnectionString_Realtime
        End Get
    End Property
    Public ReadOnly Property CedarDir() As String
        Get
            Return mCedarDir
        End Get
    End Property
    Public ReadOnly Property DahsComputerName() As String
        Get
            Return mDahsComputerName
        End Get
    End Property
    Public ReadOnly Property DahsDescription() As String
        Get
            Return mDahsDescription
        End Get
    End Property

    Public ReadOnly Property CedarLogsDir() As String
        Get
            Return mCedarLogsDir
        End Get

    End Property
    Public ReadOnly Property LocalComputerName() As String
        Get
            Return mLocalComputerName
        End Get

    End Property

    Public ReadOnly Property TempDir() As String
        Get
            Return mTempDir
        End Get

    End Property
    Public ReadOnly Property CedarSystemDir() As String
        Get
            Return mCedarSystemDir
        End Get

    End Property
    ''' <summary>
    ''' Passed through as read; nothing here checks that the directory exists.
    ''' </summary>
    Public ReadOnly Property PrimaryBackupDir() As String
        Get
            Return mPrimaryBackupDir
        End Get

    End Property
    Public ReadOnly Property SecondaryBackupDir() As String
        Get
            Return mSecondaryBackupDir
        End Get

    End Property
End Class
