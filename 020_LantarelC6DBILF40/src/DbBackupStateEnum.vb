''' <summary>Enumeration for SQL DB backup status. The integer value returned from Stored Proc LatestSQLDBBackupStatus </summary>
Public Enum DbBackupStateEnum
    ''' <summary>0 Means we are not able to interpret the value returned from Sql Server (value is outside the expectations)</summary>
    Unknown = 0
    ''' <summary>1 this is an expected value returned from Sql Server (no not look for new "Real" data)</summary>
    SqlBackupNotInProgress = 1
    ''' <summary>2 this is an expected value returned from Sql Server (save all to DB and stop looking for new "Real" data)</summary>
    SqlBackupInProgress = 2
    ''' <summary>3 when Sites are configured to use this value for this_DatabaseBackupPhase, the site's backup state must be checked at the RDCs
    ''' </summary>
    SeeOverallStatus = 3

    ''' <summary>An Error trying to get a DB backup value from the SQL Server</summary>
    ErrorGettingBackupStatusInSql = -1

    ''' <summary>An Error trying to get a DB backup value from the SQL Server</summary>
    ErrorConnectingToDB = -91

    ''' <summary>SQL Exception thrown</summary>
    ErrorCallingStoredProc = -92

    ''' <summary>SQL Exception thrown</summary>
    ErrorOther = -93

    Undetermined = Unknown
    NotInProgress = SqlBackupNotInProgress
    Idle = SqlBackupNotInProgress
    InProgress = SqlBackupInProgress
    BackupInProgress = SqlBackupInProgress
End Enum
