''' <summary>
''' Names the stored procedures for comparing and merging master site data.
''' </summary>
Module ZZSyncConstants

    Public Const cstrDBStoredProc_SyncCompareMaster As String = "csp_SyncSiteData_CompareMaster"
    Public Const cstrDBStoredProc_SyncMergeMaster As String = "csp_SyncSiteData_MergeMaster"

End Module
