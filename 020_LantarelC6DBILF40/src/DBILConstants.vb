''' <summary>
''' Timeout values in this module are in seconds, the unit ADO.NET CommandTimeout uses; 600 is five
''' times 120.
''' </summary>
Module DBILConstants
    Public Const clngXmlCharsToShowInMsg As Long = 40
#Region "Timeout Constants"
    ''' <summary> When bulk deleting old data in DB we set a MSSQL command object's CommandTimeout to be this value. </summary>
    Public Const clngQueryTimeoutForBulkDeleteQueries As Long = 120
    ''' <summary> When bulk deleting old RealtimeMsgHistory data we set a MSSQL command object's CommandTimeout to be this value. </summary>
    Public Const clngQueryTimeoutForBulkDeleteOldRealtimeHistoryData As Long = 600
#End Region
End Module
