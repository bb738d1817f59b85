Module Constants

    'Specifies whether to generate an excess report, downtime report, both or disable reports.
    Public Const DOOcc_ExcessRpt As Integer = 1
    Public Const DOOcc_DowntimeRpt As Integer = 2
    ''' <summary>
    ''' Each report option is a separate bit (1, 2, 16, 32, 64), so options combine with Or. 2 ^ n
    ''' is a Double converted to Integer here.
    ''' </summary>
    Public Const DOOcc_DetailOnly As Integer = (2 ^ 4)
    Public Const DOOcc_PrintExcludes As Integer = (2 ^ 5) ' binary 0010 0000
    Public Const DOOcc_CombineConsecutive As Integer = (2 ^ 6) ' binary 0100 0000

    ' Summary report: Downtime, with or w/o excludes from report, parts per million.
    Public Const DOOcc_SummaryReport_Downtime As Integer = DOOcc_DowntimeRpt Or DOOcc_DetailOnly Or DOOcc_PrintExcludes Or DOOcc_CombineConsecutive
    ' Summary report: Exceedance, with or w/o excludes from report, parts per million.
    Public Const DOOcc_SummaryReport_Exceedence As Integer = DOOcc_ExcessRpt Or DOOcc_DetailOnly Or DOOcc_PrintExcludes Or DOOcc_CombineConsecutive
    ''' <summary>
    ''' 1 + 16 + 64 = 81. The two summary constants above are 114 and 113, which differ from these
    ''' only by the PrintExcludes bit 32.
    ''' </summary>
    Public Const DOOcc_SummaryReport_Exceedence_NoExcludes As Integer = DOOcc_ExcessRpt Or DOOcc_DetailOnly Or DOOcc_CombineConsecutive
    Public Const DOOcc_SummaryReport_Downtime_NoExcludes As Integer = DOOcc_DowntimeRpt Or DOOcc_DetailOnly Or DOOcc_CombineConsecutive

    ''' <summary>
    ''' Same value as DOOcc_PrintExcludes, 32.
    ''' </summary>
    Public Const SpecialFunction_CalcOpTime As Integer = (2 ^ 5)

    Public Const SrcArg_PID As Integer = (0)
    Public Const SrcArg_SearchString As Integer = (1)

End Module
