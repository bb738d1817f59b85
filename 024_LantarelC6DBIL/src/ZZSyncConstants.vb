' Holds the names of two database stored procedures, one for comparing and one for merging master
' site data.
Imports VB = Microsoft.VisualBasic

Module ZZSyncConstants

#Region "Data Sync Constants"

    Public Const cstrDBStoredProc_SyncCompareMaster As String = "csp_SyncSiteData_CompareMaster"
    Public Const cstrDBStoredProc_SyncMergeMaster As String = "csp_SyncSiteData_MergeMaster"

#End Region

End Module
