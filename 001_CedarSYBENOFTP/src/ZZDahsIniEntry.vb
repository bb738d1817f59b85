'===================================================================================================
Public Class ZZDahsIniEntry

#Region "Properties"
   '----------------------------------------------------------------------------------------------------
   ' DahsID
   '----------------------------------------------------------------------------------------------------
   Private mlngDahsID As Integer

   ''' <summary>
   ''' The only property with a public setter; every other value in this class is read-only outside
   ''' the assembly and changes only through its Friend Set method.
   ''' </summary>
   Public Property DahsID() As Integer
      Get
         Return mlngDahsID
      End Get
      Set(ByVal value As Integer)
         ' Stored as given, with no range check; the value is zero until a caller sets it.
         mlngDahsID = value
      End Set
   End Property

   '----------------------------------------------------------------------------------------------------
   ' SiteID
   '----------------------------------------------------------------------------------------------------
   ' site id this dahs is associated with.
   Private mstrSiteID As String

   ''' <summary>
   ''' Read-only to outside callers; SetSiteID below is the only writer, and until it is called this
   ''' returns Nothing.
   ''' </summary>
   Public ReadOnly Property SiteID() As String
      Get
         Return mstrSiteID
      End Get
   End Property

   ''' <summary>
   ''' Friend, so only code in the same assembly can change the site; the value is stored without
   ''' trimming or validation, unlike SetPrimaryBackupDir.
   ''' </summary>
   Friend Sub SetSiteID(ByVal strNewValue As String)
      mstrSiteID = strNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' DahsComputerName
   '----------------------------------------------------------------------------------------------------
   Private mstrDahsComputerName As String

   ''' <summary>
   ''' Same pattern as SiteID: public read, Friend write, and Nothing until SetDahsComputerName
   ''' runs.
   ''' </summary>
   Public ReadOnly Property DahsComputerName() As String
      Get
         Return mstrDahsComputerName
      End Get
   End Property

   Friend Sub SetDahsComputerName(ByVal strNewValue As String)
      mstrDahsComputerName = strNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' DahsDescription
   '----------------------------------------------------------------------------------------------------
   Private mstrDahsDescription As String

   ''' <summary>
   ''' Returns the description exactly as set, with no trimming; Nothing until SetDahsDescription is
   ''' called.
   ''' </summary>
   Public ReadOnly Property DahsDescription() As String
      Get
         Return mstrDahsDescription
      End Get
   End Property

   Friend Sub SetDahsDescription(ByVal strNewValue As String)
      mstrDahsDescription = strNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' HDREnabled
   '----------------------------------------------------------------------------------------------------
   Private mblnHDREnabled As Boolean

   ''' <summary>
   ''' False until SetHDREnabled is called, because Boolean fields start as False.
   ''' </summary>
   Public ReadOnly Property HDREnabled() As Boolean
      Get
         Return mblnHDREnabled
      End Get
   End Property

   Friend Sub SetHDREnabled(ByVal blnNewValue As Boolean)
      mblnHDREnabled = blnNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' AutoOutputEnabled
   ' AutoOutputEnabledComplete
   ' AutoOutputEnabledTimeout
   '----------------------------------------------------------------------------------------------------
   Private mlngAutoOutputEnabledComplete As AutoOutputEnabledCompleteEnum
   ''' <summary>
   ''' Stored as given by SetAutoOutputEnabledTimeout; nothing in this class checks its range or
   ''' ties it to AutoOutputEnabled.
   ''' </summary>
   Private mlngAutoOutputEnabledTimeout As Integer

   ''' <summary>
   ''' Derived rather than stored: there is no separate enable flag, so auto output reads as off
   ''' only when SetAutoOutputEnabledComplete has been given the Disabled value.
   ''' </summary>
   Public ReadOnly Property AutoOutputEnabled() As Boolean
      Get
         ' Any enum value other than Disabled reads as enabled, including integral values outside
         ' the declared members, since a VB enum field can hold them.
         Return (mlngAutoOutputEnabledComplete <> AutoOutputEnabledCompleteEnum.Disabled)
      End Get
   End Property

   Public ReadOnly Property AutoOutputEnabledComplete() As AutoOutputEnabledCompleteEnum
      Get
         Return mlngAutoOutputEnabledComplete
      End Get
   End Property

   ''' <summary>
   ''' Changing this also changes AutoOutputEnabled, which reads the same field.
   ''' </summary>
   Friend Sub SetAutoOutputEnabledComplete(ByVal lngNewValue As AutoOutputEnabledCompleteEnum)
      mlngAutoOutputEnabledComplete = lngNewValue
   End Sub

   ''' <summary>
   ''' Returned exactly as stored; no default other than zero is applied here.
   ''' </summary>
   Public ReadOnly Property AutoOutputEnabledTimeout() As Integer
      Get
         Return mlngAutoOutputEnabledTimeout
      End Get
   End Property

   Friend Sub SetAutoOutputEnabledTimeout(ByVal lngNewValue As Integer)
      mlngAutoOutputEnabledTimeout = lngNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' ExtraTraceMsgsEnabled
   '----------------------------------------------------------------------------------------------------
   Private mblnExtraTraceMsgsEnabled As Boolean

   ''' <summary>
   ''' False until SetExtraTraceMsgsEnabled is called; the class only holds the flag and acts on
   ''' nothing itself.
   ''' </summary>
   Public ReadOnly Property ExtraTraceMsgsEnabled() As Boolean
      Get
         Return mblnExtraTraceMsgsEnabled
      End Get
   End Property

   Friend Sub SetExtraTraceMsgsEnabled(ByVal blnNewValue As Boolean)
      mblnExtraTraceMsgsEnabled = blnNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' LogFlushEnabled
   '----------------------------------------------------------------------------------------------------
   Private mblnLogFlushEnabled As Boolean

   ''' <summary>
   ''' False until SetLogFlushEnabled is called; like the other flags here it is plain storage.
   ''' </summary>
   Public ReadOnly Property LogFlushEnabled() As Boolean
      Get
         Return mblnLogFlushEnabled
      End Get
   End Property

   Friend Sub SetLogFlushEnabled(ByVal blnNewValue As Boolean)
      mblnLogFlushEnabled = blnNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' ReportsURL
   '----------------------------------------------------------------------------------------------------
   Private mstrReportsURL As String

   ''' <summary>
   ''' The URL is held as an unvalidated string; it is not parsed or checked for form here.
   ''' </summary>
   Public ReadOnly Property ReportsURL() As String
      Get
         Return mstrReportsURL
      End Get
   End Property

   Friend Sub SetReportsURL(ByVal strNewValue As String)
      mstrReportsURL = strNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' CedarDir
   '----------------------------------------------------------------------------------------------------
   Private mstrCedarDir As String

   ''' <summary>
   ''' Returned as set by SetCedarDir; no trailing separator is added or removed.
   ''' </summary>
   Public ReadOnly Property CedarDir() As String
      Get
         Return mstrCedarDir
      End Get
   End Property

   Friend Sub SetCedarDir(ByVal strNewValue As String)
      mstrCedarDir = strNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' CedarLogsDir
   '----------------------------------------------------------------------------------------------------
   Private mstrCedarLogsDir As String

   ''' <summary>
   ''' Returned as set by SetCedarLogsDir; unlike PrimaryBackupDir, no trimming is applied.
   ''' </summary>
   Public ReadOnly Property CedarLogsDir() As String
      Get
         Return mstrCedarLogsDir
      End Get
   End Property

   Friend Sub SetCedarLogsDir(ByVal strNewValue As String)
      mstrCedarLogsDir = strNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' PrimaryBackupDir
   '----------------------------------------------------------------------------------------------------
   Private mstrPrimaryBackupDir As String

   ''' <summary>
   ''' Returns the normalized list built by SetPrimaryBackupDir, not the raw text the caller passed.
   ''' </summary>
   Public ReadOnly Property PrimaryBackupDir() As String
      Get
         Return mstrPrimaryBackupDir
      End Get
   End Property

   ''' <summary>
   ''' Accepts a semicolon-separated list of folders and stores it with whitespace trimmed around
   ''' each entry.
   ''' </summary>
   Friend Sub SetPrimaryBackupDir(ByVal strNewValue As String)
      ' The raw value is stored first so that Nothing or an empty string passes through unchanged
      ' and skips the normalization below.
      mstrPrimaryBackupDir = strNewValue

      If String.IsNullOrEmpty(mstrPrimaryBackupDir) = False Then
         ' Split keeps empty entries, so "A;;B" yields three items and is rejoined as "A;;B"; a
         ' whitespace-only value such as " " becomes one item that trims to an empty string.
         Dim astr() As String = mstrPrimaryBackupDir.Split(";"c)
         ' GetUpperBound(0) is the last valid index, so the loop covers every item; the array is
         ' never empty here because the string is non-empty.
         For intIndex As Integer = 0 To astr.GetUpperBound(0)
            ' Trim removes only leading and trailing whitespace, so spaces inside a path such as
            ' "C:\My Backups" are kept.
            astr(intIndex) = astr(intIndex).Trim()
         Next
         ' Rejoining with a bare semicolon overwrites the stored value, e.g. " C:\A ; D:\B "
         ' becomes "C:\A;D:\B".
         mstrPrimaryBackupDir = String.Join(";", astr)
      End If
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' SqlConnectionString_Alarms
   ' SqlConnectionString_Config
   ' SqlConnectionString_Data
   ' SqlConnectionString_DataShortTerm
   ' SqlConnectionString_Realtime
   '----------------------------------------------------------------------------------------------------
   Private mstrSQLConnectionString_Alarms_ADO As String
   ''' <summary>
   ''' Each database has an interactive and a Noninteractive string, and each of those is held
   ''' twice, as an _ADO and a _DotNet form, giving twenty independent fields.
   ''' </summary>
   Private mstrSQLConnectionString_Config_ADO As String
   Private mstrSQLConnectionString_Data_ADO As String
   Private mstrSQLConnectionString_DataShortTerm_ADO As String
   Private mstrSQLConnectionString_Realtime_ADO As String
   Private mstrSQLConnectionString_AlarmsNoninteractive_ADO As String
   Private mstrSQLConnectionString_ConfigNoninteractive_ADO As String
   Private mstrSQLConnectionString_DataNoninteractive_ADO As String
   Private mstrSQLConnectionString_DataShortTermNoninteractive_ADO As String
   Private mstrSQLConnectionString_RealtimeNoninteractive_ADO As String

   ''' <summary>
   ''' The _DotNet fields are set separately from the _ADO fields; no setter derives one form from
   ''' the other, so loading code must fill both.
   ''' </summary>
   Private mstrSQLConnectionString_Alarms_DotNet As String
   Private mstrSQLConnectionString_Config_DotNet As String
   Private mstrSQLConnectionString_Data_DotNet As String
   Private mstrSQLConnectionString_DataShortTerm_DotNet As String
   Private mstrSQLConnectionString_Realtime_DotNet As String
   Private mstrSQLConnectionString_AlarmsNoninteractive_DotNet As String
   Private mstrSQLConnectionString_ConfigNoninteractive_DotNet As String
   Private mstrSQLConnectionString_DataNoninteractive_DotNet As String
   Private mstrSQLConnectionString_DataShortTermNoninteractive_DotNet As String
   Private mstrSQLConnectionString_RealtimeNoninteractive_DotNet As String

   ''' <summary>
   ''' Properties without a suffix return the _ADO form; callers wanting the .NET form must use the
   ''' matching _DotNet property.
   ''' </summary>
   Public ReadOnly Property SqlConnectionString_Alarms() As String
      Get
         Return mstrSQLConnectionString_Alarms_ADO
      End Get
   End Property

   ''' <summary>
   ''' Stores only the ADO string; SqlConnectionString_Alarms_DotNet is left as it was.
   ''' </summary>
   Friend Sub SetSqlConnectionString_Alarms(ByVal strNewValue As String)
      mstrSQLConnectionString_Alarms_ADO = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_Config() As String
      Get
         Return mstrSQLConnectionString_Config_ADO
      End Get
   End Property

   Friend Sub SetSqlConnectionString_Config(ByVal strNewValue As String)
      mstrSQLConnectionString_Config_ADO = strNewValue
   End Sub

   ''' <summary>
   ''' Returns the ADO Data string, which is held apart from DataShortTerm; neither falls back to
   ''' the other when unset.
   ''' </summary>
   Public ReadOnly Property SqlConnectionString_Data() As String
      Get
         Return mstrSQLConnectionString_Data_ADO
      End Get
   End Property

   Friend Sub SetSqlConnectionString_Data(ByVal strNewValue As String)
      mstrSQLConnectionString_Data_ADO = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_DataShortTerm() As String
      Get
         Return mstrSQLConnectionString_DataShortTerm_ADO
      End Get
   End Property

   Friend Sub SetSqlConnectionString_DataShortTerm(ByVal strNewValue As String)
      mstrSQLConnectionString_DataShortTerm_ADO = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_Realtime() As String
      Get
         Return mstrSQLConnectionString_Realtime_ADO
      End Get
   End Property

   Friend Sub SetSqlConnectionString_Realtime(ByVal strNewValue As String)
      mstrSQLConnectionString_Realtime_ADO = strNewValue
   End Sub

   '***********************************************************
   ' "_NonInteractive" Connection Strings
   '***********************************************************

   Public ReadOnly Property SqlConnectionString_AlarmsNoninteractive() As String
      Get
         ' Returns the Noninteractive ADO field, distinct from SqlConnectionString_Alarms; the two
         ' are never copied into each other in this class.
         Return mstrSQLConnectionString_AlarmsNoninteractive_ADO
      End Get
   End Property

   ''' <summary>
   ''' Setting the Noninteractive string leaves the interactive Alarms string and both _DotNet forms
   ''' untouched.
   ''' </summary>
   Friend Sub SetSqlConnectionString_AlarmsNoninteractive(ByVal strNewValue As String)
      mstrSQLConnectionString_AlarmsNoninteractive_ADO = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_ConfigNoninteractive() As String
      Get
         Return mstrSQLConnectionString_ConfigNoninteractive_ADO
      End Get
   End Property

   Friend Sub SetSqlConnectionString_ConfigNoninteractive(ByVal strNewValue As String)
      mstrSQLConnectionString_ConfigNoninteractive_ADO = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_DataNoninteractive() As String
      Get
         Return mstrSQLConnectionString_DataNoninteractive_ADO
      End Get
   End Property

   Friend Sub SetSqlConnectionString_DataNoninteractive(ByVal strNewValue As String)
      mstrSQLConnectionString_DataNoninteractive_ADO = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_DataShortTermNoninteractive() As String
      Get
         Return mstrSQLConnectionString_DataShortTermNoninteractive_ADO
      End Get
   End Property

   Friend Sub SetSqlConnectionString_DataShortTermNoninteractive(ByVal strNewValue As String)
      mstrSQLConnectionString_DataShortTermNoninteractive_ADO = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_RealtimeNoninteractive() As String
      Get
         Return mstrSQLConnectionString_RealtimeNoninteractive_ADO
      End Get
   End Property

   Friend Sub SetSqlConnectionString_RealtimeNoninteractive(ByVal strNewValue As String)
      mstrSQLConnectionString_RealtimeNoninteractive_ADO = strNewValue
   End Sub

   ' DOTNET
   Public ReadOnly Property SqlConnectionString_Alarms_DotNet() As String
      Get
         ' The _DotNet properties mirror the ADO ones name for name, each reading its own field
         ' with the _DotNet suffix.
         Return mstrSQLConnectionString_Alarms_DotNet
      End Get
   End Property

   ''' <summary>
   ''' Stores only the .NET form; the ADO Alarms string must be set through
   ''' SetSqlConnectionString_Alarms.
   ''' </summary>
   Friend Sub SetSqlConnectionString_Alarms_DotNet(ByVal strNewValue As String)
      mstrSQLConnectionString_Alarms_DotNet = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_Config_DotNet() As String
      Get
         Return mstrSQLConnectionString_Config_DotNet
      End Get
   End Property

   Friend Sub SetSqlConnectionString_Config_DotNet(ByVal strNewValue As String)
      mstrSQLConnectionString_Config_DotNet = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_Data_DotNet() As String
      Get
         Return mstrSQLConnectionString_Data_DotNet
      End Get
   End Property

   Friend Sub SetSqlConnectionString_Data_DotNet(ByVal strNewValue As String)
      mstrSQLConnectionString_Data_DotNet = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_DataShortTerm_DotNet() As String
      Get
         Return mstrSQLConnectionString_DataShortTerm_DotNet
      End Get
   End Property

   Friend Sub SetSqlConnectionString_DataShortTerm_DotNet(ByVal strNewValue As String)
      mstrSQLConnectionString_DataShortTerm_DotNet = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_Realtime_DotNet() As String
      Get
         Return mstrSQLConnectionString_Realtime_DotNet
      End Get
   End Property

   Friend Sub SetSqlConnectionString_Realtime_DotNet(ByVal strNewValue As String)
      mstrSQLConnectionString_Realtime_DotNet = strNewValue
   End Sub

   '***********************************************************
   ' "_NonInteractive" Connection Strings
   '***********************************************************

   Public ReadOnly Property SqlConnectionString_AlarmsNoninteractive_DotNet() As String
      Get
         ' Returns Nothing until SetSqlConnectionString_AlarmsNoninteractive_DotNet is called, as
         ' with every connection string here.
         Return mstrSQLConnectionString_AlarmsNoninteractive_DotNet
      End Get
   End Property

   Friend Sub SetSqlConnectionString_AlarmsNoninteractive_DotNet(ByVal strNewValue As String)
      mstrSQLConnectionString_AlarmsNoninteractive_DotNet = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_ConfigNoninteractive_DotNet() As String
      Get
         Return mstrSQLConnectionString_ConfigNoninteractive_DotNet
      End Get
   End Property

   Friend Sub SetSqlConnectionString_ConfigNoninteractive_DotNet(ByVal strNewValue As String)
      mstrSQLConnectionString_ConfigNoninteractive_DotNet = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_DataNoninteractive_DotNet() As String
      Get
         Return mstrSQLConnectionString_DataNoninteractive_DotNet
      End Get
   End Property

   Friend Sub SetSqlConnectionString_DataNoninteractive_DotNet(ByVal strNewValue As String)
      mstrSQLConnectionString_DataNoninteractive_DotNet = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_DataShortTermNoninteractive_DotNet() As String
      Get
         Return mstrSQLConnectionString_DataShortTermNoninteractive_DotNet
      End Get
   End Property

   Friend Sub SetSqlConnectionString_DataShortTermNoninteractive_DotNet(ByVal strNewValue As String)
      mstrSQLConnectionString_DataShortTermNoninteractive_DotNet = strNewValue
   End Sub

   Public ReadOnly Property SqlConnectionString_RealtimeNoninteractive_DotNet() As String
      Get
         Return mstrSQLConnectionString_RealtimeNoninteractive_DotNet
      End Get
   End Property

   Friend Sub SetSqlConnectionString_RealtimeNoninteractive_DotNet(ByVal strNewValue As String)
      mstrSQLConnectionString_RealtimeNoninteractive_DotNet = strNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   ' AffinityMask_IOS, AffinityMask_DR, AffinityMask_DM, AffinityMask_RG and AffinityMask_DBE
   '----------------------------------------------------------------------------------------------------
   Private mlngAffinityMask_IOS As Integer
   ''' <summary>
   ''' The five masks are declared in a different order than their properties, but each field has
   ''' exactly one getter and one Friend setter.
   ''' </summary>
   Private mlngAffinityMask_DM As Integer
   Private mlngAffinityMask_DR As Integer
   Private mlngAffinityMask_RG As Integer
   Private mlngAffinityMask_DBE As Integer

   ''' <summary>
   ''' Returned as stored; this class does no masking, bit check or range check on the Integer
   ''' value.
   ''' </summary>
   Public ReadOnly Property AffinityMask_IOS() As Integer
      Get
         Return mlngAffinityMask_IOS
      End Get
   End Property

   ''' <summary>
   ''' Any Integer is accepted, including zero and negative values, and stored unchanged.
   ''' </summary>
   Friend Sub SetAffinityMask_IOS(ByVal lngNewValue As Integer)
      mlngAffinityMask_IOS = lngNewValue
   End Sub

   Public ReadOnly Property AffinityMask_DR() As Integer
      Get
         Return mlngAffinityMask_DR
      End Get
   End Property

   Friend Sub SetAffinityMask_DR(ByVal lngNewValue As Integer)
      mlngAffinityMask_DR = lngNewValue
   End Sub

   Public ReadOnly Property AffinityMask_DM() As Integer
      Get
         Return mlngAffinityMask_DM
      End Get
   End Property

   Friend Sub SetAffinityMask_DM(ByVal lngNewValue As Integer)
      mlngAffinityMask_DM = lngNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   Public ReadOnly Property AffinityMask_RG() As Integer
      Get
         ' Zero until SetAffinityMask_RG is called, since Integer fields start at zero.
         Return mlngAffinityMask_RG
      End Get
   End Property

   Friend Sub SetAffinityMask_RG(ByVal lngNewValue As Integer)
      mlngAffinityMask_RG = lngNewValue
   End Sub

   '----------------------------------------------------------------------------------------------------
   Public ReadOnly Property AffinityMask_DBE() As Integer
      Get
         ' Same storage rules as the other masks: zero by default and no validation on set.
         Return mlngAffinityMask_DBE
      End Get
   End Property

   Friend Sub SetAffinityMask_DBE(ByVal lngNewValue As Integer)
      mlngAffinityMask_DBE = lngNewValue
   End Sub

#End Region

End Class
'=================================================================================================== class ZZDahsIniEntry
