''' <summary>
''' Holds Friend-scoped string constants for the alarm categories, the alarm stored procedures, the
''' Alarms table and its fields, and the XValue subnode names, plus text-length limits, and one
''' check that tells whether a string is one of the eight category values. The check upper-cases its
''' input and compares it against the base category constants, so every category it accepts is
''' written here in upper case.
''' </summary>
Friend Module ZZDBAlarmConstants

#Region "Constants - Alarm categories"
    Public Const cstrAlarmCategory_CEMS As String = "CEMS"
    Public Const cstrAlarmCategory_Status As String = "STATUS"
    Public Const cstrAlarmCategory_Limit As String = "LIMIT"
    Public Const cstrAlarmCategory_Comm As String = "COMM"
    Public Const cstrAlarmCategory_DAS As String = "DAS"
    Public Const cstrAlarmCategory_DBBackup As String = "BACKUP"
    Public Const cstrAlarmCategory_Security As String = "SECURITY"
    Public Const cstrAlarmCategory_Config As String = "CONFIG"

    ''' <summary>
    ''' Each localized constant has exactly the same value as its base constant, so a category
    ''' string matches both and the recognition check needs no separate branches for them.
    ''' </summary>
    Public Const cstrAlarmCategory_CEMS_Localized As String = cstrAlarmCategory_CEMS
    Public Const cstrAlarmCategory_Status_Localized As String = cstrAlarmCategory_Status
    Public Const cstrAlarmCategory_Limit_Localized As String = cstrAlarmCategory_Limit
    Public Const cstrAlarmCategory_Comm_Localized As String = cstrAlarmCategory_Comm
    Public Const cstrAlarmCategory_DAS_Localized As String = cstrAlarmCategory_DAS
    Public Const cstrAlarmCategory_DBBackup_Localized As String = cstrAlarmCategory_DBBackup
    Public Const cstrAlarmCategory_Security_Localized As String = cstrAlarmCategory_Security
    Public Const cstrAlarmCategory_Config_Localized As String = cstrAlarmCategory_Config

    ''' <summary>
    ''' Returns true if the given category string is one of the recognized Alarm categories;
    ''' its comparison is case-insensitive.
    ''' </summary>
    Public Function IsRecognizedAlarmCategory(ByVal category As String) As Boolean
        ' Null and empty both give False here, before ToUpperInvariant could be called on a null
        ' reference.
        If String.IsNullOrEmpty(category) Then
            Return False
        End If

        ' Upper-casing first is what makes the match case-insensitive: "comm" becomes "COMM" and
        ' then equals the constant. This works only because every category constant is stored in
        ' upper case.
        category = category.ToUpperInvariant()

        ' String.Compare here is case-sensitive, so a new category added in lower or mixed case
        ' would never match an upper-cased input.
        If String.Compare(category, cstrAlarmCategory_CEMS) = 0 Then
            Return True
        ElseIf String.Compare(category, cstrAlarmCategory_Status) = 0 Then
            Return True
        ElseIf String.Compare(category, cstrAlarmCategory_Limit) = 0 Then
            Return True
        ElseIf String.Compare(category, cstrAlarmCategory_Comm) = 0 Then
            Return True
        ElseIf String.Compare(category, cstrAlarmCategory_DAS) = 0 Then
            Return True
        ElseIf String.Compare(category, cstrAlarmCategory_DBBackup) = 0 Then
            Return True
        ElseIf String.Compare(category, cstrAlarmCategory_Security) = 0 Then
            Return True
        ElseIf String.Compare(category, cstrAlarmCategory_Config) = 0 Then
            Return True
        Else
            ' Any other value ends here, including a category with surrounding spaces, because the
            ' input is not trimmed.
            Return False
        End If
    End Function
#End Region

#Region "Constants - Database strings: table names, proc names, field names, field size constants"

#Region "Constants - DB Proc Names - Alarms"
    ''' <summary>
    ''' Because these are Public members of a Friend module, the names can be used anywhere in this
    ''' assembly but not outside it.
    ''' </summary>
    Public Const cstrDBStoredProc_AckAlarm As String = "csp_AckAlarm"
    Public Const cstrDBStoredProc_DeleteAlarmsRange As String = "csp_DeleteAlarmsRange"
    Public Const cstrDBStoredProc_GetAlarm1Guid As String = "csp_GetAlarm1Guid"
    Public Const cstrDBStoredProc_GetAlarms As String = "csp_GetAlarms"
    Public Const cstrDBStoredProc_GetEarliestActiveAlarm As String = "csp_GetEarliestActiveAlarm"
    Public Const cstrDBStoredProc_GetUnackedAlarmCount As String = "csp_GetUnackedAlarmCount"
    Public Const cstrDBStoredProc_InactivateAlarm As String = "csp_InactivateAlarm"
    Public Const cstrDBStoredProc_InactivateAllAlarms As String = "csp_InactivateAllAlarms"
    Public Const cstrDBStoredProc_InsertAlarm As String = "csp_InsertAlarm"
    Public Const cstrDBStoredProc_MarkAlarmAsEmailed As String = "csp_MarkAlarmAsEmailed"
#End Region

#Region "Constants - DB Table Names - Alarms"
    Public Const cstrDBTable_Alarms As String = "Alarms"
#End Region

#Region "Constants - DB Field Names - Alarms"
    Public Const cstrDBFieldName_Alarms_RecordID As String = "RecordID"
    Public Const cstrDBFieldName_Alarms_SiteID As String = "SiteID"
    Public Const cstrDBFieldName_Alarms_Category As String = "Category"
    Public Const cstrDBFieldName_Alarms_Severity As String = "Severity"
    Public Const cstrDBFieldName_Alarms_AlarmMsg As String = "AlarmMsg"
    Public Const cstrDBFieldName_Alarms_ActiveDate As String = "ActiveDate"
    Public Const cstrDBFieldName_Alarms_InactiveDate As String = "InactiveDate"
    Public Const cstrDBFieldName_Alarms_XAckData As String = "XAckData"
    Public Const cstrDBFieldName_Alarms_XValue As String = "XValue"
    Public Const cstrDBFieldName_Alarms_AlarmGroup As String = "AlarmGroup"
    Public Const cstrDBFieldName_Alarms_AlarmSource As String = "AlarmSource"


    Public Const cstrDBFieldName_Alarms_CreatedBy As String = "CreatedBy"
    Public Const cstrDBFieldName_Alarms_CreatedDate As String = "CreatedDate"
#End Region

#Region "Constants - DB Field Size - Alarms"
    ''' <summary>
    ''' Const values are copied into each place they are used at compile time, so a changed limit
    ''' takes effect only after the code using it is rebuilt.
    ''' </summary>
    Public Const clngDBTextMaxLength_Alarms_Category As Integer = 20
    Public Const clngDBTextMaxLength_Alarms_Group As Integer = 20
    Public Const clngDBTextMaxLength_Alarms_Source As Integer = 255
    Public Const clngDBTextMaxLength_Alarms_DasMsg As Integer = 255
#End Region

#End Region

#Region "Constant - DB XValue Field Subnode names"
    ''' <summary>
    ''' These are plain node-name strings, so any code that matches them against stored data depends
    ''' on their exact spelling and case.
    ''' </summary>
    Public Const cstrDBXValueNodeName_Alarms_Element_DasMsg As String = "DasMsg"
    Public Const cstrDBXValueNodeName_Alarms_Element_AlternateAudio As String = "AlternateAudio"
    Public Const cstrDBXValueNodeName_Alarms_Element_ManualResetOnly As String = "ManualResetOnly"
    Public Const cstrDBXValueNodeName_Alarms_Element_CustomEmailToList As String = "CustomEmailToList"
#End Region

End Module
