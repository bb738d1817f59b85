' Captures one DAHS configuration from a ZZIniFileWrapper and serves it through properties. Each
' dahsID constructor builds a wrapper and chains to the wrapper constructor. That constructor
' copies connection strings, folders, computer names, switches and redundant-DAS settings once.
' Reads then return these captured values and never go back to the wrapper. UserName is the only
' settable member and starts as Nothing; Now is the only property computed on each read.
Option Explicit On
Option Strict On

Imports Lantarel.C6.Clock

Public Class ZZSelectedDahs

  ''' <summary>
  ''' Copied from the wrapper, but no property exposes it, so only this class and derived classes
  ''' can read it.
  ''' </summary>
  Protected mIniSuccessfullyLoaded As Boolean
  Protected mDahsID As Integer
  Protected mSiteID As String

  ''' <summary>
  ''' Set once in the constructor and never changed by this class, so an instance keeps these values
  ''' for its lifetime.
  ''' </summary>
  Protected mSqlConnectionString_Alarms As String
  Protected mSqlConnectionString_Config As String
  Protected mSqlConnectionString_Data As String
  Protected mSqlConnectionString_DataShortTerm As String
  Protected mSqlConnectionString_Realtime As String

  Protected mCedarDir As String
  Protected mDahsComputerName As String
  Protected mDahsDescription As String
  Protected mCedarLogsDir As String
  Protected mLocalComputerName As String
  Protected mPrimaryBackupDir As String
  Protected mSecondaryBackupDir As String
  Protected mCedarSystemDir As String
  Protected mTempDir As String

  Protected mAutoOutputEnabled As Boolean
  Protected mHDREnabled As Boolean
  Protected mExtraTraceMsgsEnabled As Boolean
  Protected mUserName As String 'may not be applicable in some cases

  ''' <summary>
  ''' Stays Nothing unless the wrapper-and-estimator constructor received one.
  ''' </summary>
  Protected mDahsClockEstimator As ClockEstimator

#Region " Properties "

  ''' <summary>
  ''' Forwards with isNonInteractiveProcess False, affinity NotApplicable, and False as the
  ''' wrapper's last argument, where the (dahsID, readOnly) form passes True.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()>
  Public Sub New(ByVal dahsID As Integer)
    'use this constructor if you want to gather INI info in general (not applying CPU affinity settings)
    Me.New(New ZZIniFileWrapper(dahsID, False, ZZIniFileWrapper.AppCategoryProcessorAffinity.NotApplicable, False))
  End Sub

  ''' <summary>
  ''' Passes its arguments straight into the new wrapper, with False as the last argument and no
  ''' clock estimator.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()>
  Public Sub New(ByVal dahsID As Integer, ByVal isNonInteractiveProcess As Boolean, ByVal setCpuAffinity As ZZIniFileWrapper.AppCategoryProcessorAffinity)
    'use this constructor if you want to gather INI info in general, or apply CPU affinity based on the configured
    'selections made in OptionsC6 (look for the entry "OvernightProcess" at the bottom of the "INI File" section)
    Me.New(New ZZIniFileWrapper(dahsID, isNonInteractiveProcess, setCpuAffinity, False))
  End Sub

  ''' <summary>
  ''' Throws when the INI file cannot be read or has no section for dahsID. The INI file is only read
  ''' (readOnly); nothing here writes it.
  ''' </summary>
  Public Sub New(ByVal dahsID As Integer, ByVal [readOnly] As Boolean)
    ' Chains like the other dahsID forms, with isNonInteractiveProcess False and affinity
    ' NotApplicable, but passes True as the wrapper's last argument.
    Me.New(New ZZIniFileWrapper(dahsID, False, ZZIniFileWrapper.AppCategoryProcessorAffinity.NotApplicable, True))
  End Sub

  <System.Diagnostics.DebuggerStepThrough()>
  Public Sub New(ByVal iniWrapper As ZZIniFileWrapper)
    Me.New(iniWrapper, Nothing)
  End Sub

  ''' <summary>
  ''' Every other constructor ends here, and it assigns each field and all four auto-properties, so
  ''' a new field must be copied here to be set on every path. A Nothing iniWrapper throws
  ''' NullReferenceException at the first read.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()>
  Public Sub New(ByVal iniWrapper As ZZIniFileWrapper, ByVal dahsClockEstimator As ClockEstimator)
    ' The load flag is stored but not checked; the other values are copied whatever it holds.
    mIniSuccessfullyLoaded = iniWrapper.IniSuccessfullyLoaded
    mDahsID = iniWrapper.DahsID
    mSiteID = iniWrapper.SiteID

    mSqlConnectionString_Alarms = iniWrapper.SqlConnectionString_Alarms
    mSqlConnectionString_Config = iniWrapper.SqlConnectionString_Config
    mSqlConnectionString_Data = iniWrapper.SqlConnectionString_Data
    mSqlConnectionString_DataShortTerm = iniWrapper.SqlConnectionString_DataShortTerm
    mSqlConnectionString_Realtime = iniWrapper.SqlConnectionString_Realtime

    mCedarDir = iniWrapper.CedarDir
    mDahsComputerName = iniWrapper.DahsComputerName
    mDahsDescription = iniWrapper.DahsDescription
    mCedarLogsDir = iniWrapper.CedarLogsDir
    mLocalComputerName = iniWrapper.LocalComputerName
    mPrimaryBackupDir = iniWrapper.PrimaryBackupDir
    mSecondaryBackupDir = iniWrapper.SecondaryBackupDir
    mCedarSystemDir = iniWrapper.CedarSystemDir
    mTempDir = iniWrapper.TempDir

    mAutoOutputEnabled = iniWrapper.AutoOutputEnabled
    mHDREnabled = iniWrapper.HDREnabled
    mExtraTraceMsgsEnabled = iniWrapper.ExtraTraceMsgsEnabled
    ' ReadOnly auto-properties can be assigned only in a constructor, so these four can never
    ' change afterwards.
    RedundantDasRole = iniWrapper.RedundantDasRole
    RedundantDASSyncStagingEnabled = iniWrapper.RedundantDASSyncStagingEnabled
    RedundantDASSyncCompareEnabled = iniWrapper.RedundantDASSyncCompareEnabled
    RedundantDASSyncMergeEnabled = iniWrapper.RedundantDASSyncMergeEnabled
    ' Starts as Nothing whatever the wrapper holds; only the UserName setter fills it.
    mUserName = Nothing
    mDahsClockEstimator = dahsClockEstimator
  End Sub

  Public ReadOnly Property DahsID() As Integer
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mDahsID
    End Get
  End Property

  Public ReadOnly Property SiteID() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mSiteID
    End Get
  End Property


  ''' <summary>
  ''' Returned exactly as copied; this class neither validates nor opens any connection string.
  ''' </summary>
  Public ReadOnly Property SqlConnectionString_Alarms() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mSqlConnectionString_Alarms
    End Get
  End Property
  Public ReadOnly Property SqlConnectionString_Config() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mSqlConnectionString_Config
    End Get
  End Property
  Public ReadOnly Property SqlConnectionString_Data() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mSqlConnectionString_Data
    End Get
  End Property

  Public ReadOnly Property SqlConnectionString_DataShortTerm() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mSqlConnectionString_DataShortTerm
    End Get
  End Property

  Public ReadOnly Property SqlConnectionString_Realtime() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mSqlConnectionString_Realtime
    End Get
  End Property


  Public ReadOnly Property CedarDir() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mCedarDir
    End Get
  End Property

  Public ReadOnly Property DahsComputerName() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mDahsComputerName
    End Get
  End Property

  Public ReadOnly Property DahsDescription() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mDahsDescription
    End Get
  End Property

  Public ReadOnly Property CedarLogsDir() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mCedarLogsDir
    End Get
  End Property

  Public ReadOnly Property LocalComputerName() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mLocalComputerName
    End Get
  End Property

  ''' <summary>
  ''' Evaluated on every read through ZZDateMethods.NowLocal, not captured at construction; the
  ''' Obsolete attribute makes each use raise a compiler warning.
  ''' </summary>
  <Obsolete("Use ZZDateMethods.NowLocal instead.")>
  Public ReadOnly Property Now() As Date
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return ZZDateMethods.NowLocal()
    End Get
  End Property

  Public ReadOnly Property TempDir() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mTempDir
    End Get
  End Property

  Public ReadOnly Property CedarSystemDir() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mCedarSystemDir
    End Get
  End Property
  Public ReadOnly Property PrimaryBackupDir() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mPrimaryBackupDir
    End Get
  End Property
  Public ReadOnly Property SecondaryBackupDir() As String
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mSecondaryBackupDir
    End Get
  End Property

  Public ReadOnly Property AutoOutputEnabled() As Boolean
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mAutoOutputEnabled
    End Get
  End Property

  Public ReadOnly Property HDREnabled() As Boolean
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mHDREnabled
    End Get
  End Property

  Public ReadOnly Property ExtraTraceMsgsEnabled() As Boolean
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mExtraTraceMsgsEnabled
    End Get
  End Property

  ''' <summary>
  ''' Backed by compiler-generated fields that only the wrapper constructor sets.
  ''' </summary>
  Public ReadOnly Property RedundantDasRole As ZZIniFileWrapper.RedundantDasRoleOptions
  Public ReadOnly Property RedundantDASSyncStagingEnabled As Boolean
  Public ReadOnly Property RedundantDASSyncCompareEnabled As Boolean
  Public ReadOnly Property RedundantDASSyncMergeEnabled As Boolean

  ''' <summary>
  ''' The setter stores the value with no validation or locking.
  ''' </summary>
  Public Property UserName() As String
    'this property may or may not be set, depending on whether this object is being used as an 
    'independent singleton, or a member of object (of type PresentationObjects) (which holds info
    'on the currently logged in user)
    <System.Diagnostics.DebuggerStepThrough()> Get
      Return mUserName
    End Get
    <System.Diagnostics.DebuggerStepThrough()> Set(ByVal value As String)
      mUserName = value
    End Set
  End Property

#End Region

End Class
