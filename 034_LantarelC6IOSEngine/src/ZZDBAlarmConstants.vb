' Holds the names used for alarm records: the category codes, the Alarms table and its column
' names, the stored procedure names, text length limits and element names. It also has a check
' that a category string is one of the eight built-in codes. IsRecognizedAlarmCategory upper-cases
' its input and then compares it against the canonical category constants only.
Option Strict On
Option Explicit On

''' <summary>
''' Friend limits these constants and the function to the assembly that contains this module.
''' </summary>
Friend Module ZZDBAlarmConstants
    ''' <summary>
    ''' Each category code is upper case, which IsRecognizedAlarmCategory relies on after it
    ''' upper-cases its input.
    ''' </summary>
    Public Const cstrAlarmCategory_CEMS As String = "CEMS"
    Public Const cstrAlarmCategory_Status As String = "STATUS"
    Public Const cstrAlarmCategory_Limit As String = "LIMIT"
    Public Const cstrAlarmCategory_Comm As String = "COMM"
    Public Const cstrAlarmCategory_DAS As String = "DAS"
    Public Const cstrAlarmCategory_DBBackup As String = "BACKUP"
    Public Const cstrAlarmCategory_Security As String = "SECURITY"
    Public Const cstrAlarmCategory_Config As String = "CONFIG"

    ''' <summary>
    ''' These localized values currently equal the canonical codes, but IsRecognizedAlarmCategory
    ''' does not check them, so a change here does not change which categories it accepts.
    ''' </summary>
    Public Const cstrAlarmCategory_CEMS_Localized As String = "CEMS"
    Public Const cstrAlarmCategory_Status_Localized As String = "STATUS"
    Public Const cstrAlarmCategory_Limit_Localized As String = "LIMIT"
    Public Const cstrAlarmCategory_Comm_Localized As String = "COMM"
    Public Const cstrAlarmCategory_DAS_Localized As String = "DAS"
    Public Const cstrAlarmCategory_DBBackup_Localized As String = "BACKUP"
    Public Const cstrAlarmCategory_Security_Localized As String = "SECURITY"
    Public Const cstrAlarmCategory_Config_Localized As String = "CONFIG"

    '*********************************************************************************
    '    Database Constants
    '*********************************************************************************
    Public Const cstrDBTable_Alarms As String = "Alarms"

    '*********************************************************************************
    '    Table Alarms fields
    '*********************************************************************************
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

    '*********************************************************************************
    '    DB Stored Procedures
    '*********************************************************************************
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

    '*********************************************************************************
    '    Max lengths
    '*********************************************************************************
    Public Const clngDBTextMaxLength_Alarms_Category As Integer = 20
    ''' <summary>
    ''' These are plain character counts; nothing in this module enforces them.
    ''' </summary>
    Public Const clngDBTextMaxLength_Alarms_Group As Integer = 20
    Public Const clngDBTextMaxLength_Alarms_Source As Integer = 255
    Public Const clngDBTextMaxLength_Alarms_DasMsg As Integer = 255

    Public Const cstrDBXValueNodeName_Alarms_Element_DasMsg As String = "DasMsg"
    Public Const cstrDBXValueNodeName_Alarms_Element_AlternateAudio As String = "AlternateAudio"
    Public Const cstrDBXValueNodeName_Alarms_Element_ManualResetOnly As String = "ManualResetOnly"
    Public Const cstrDBXValueNodeName_Alarms_Element_CustomEmailToList As String = "CustomEmailToList" 'returns a list of email addresses

    Public Function IsRecognizedAlarmCategory(category As String) As Boolean
        '********************************************************************************
        'returns True if category is one of the hard-coded categories
        'else returns False
        '********************************************************************************
        If String.IsNullOrEmpty(category) Then Return False

        ' Upper-casing with the invariant culture makes the match case-insensitive without
        ' depending on the current culture, so "cems" and "Cems" both become "CEMS" and return
        ' True. Reassigning the parameter does not affect the caller's variable, because it is
        ' passed ByVal.
        category = category.ToUpperInvariant
        ' Each Case is a plain string match against one canonical code; all eight branches return
        ' True and differ only in the constant they test.
        Select Case category
            Case cstrAlarmCategory_CEMS
                Return True
            Case cstrAlarmCategory_Status
                Return True
            Case cstrAlarmCategory_Limit
                Return True
            Case cstrAlarmCategory_Comm
                Return True
            Case cstrAlarmCategory_DAS
                Return True
            Case cstrAlarmCategory_DBBackup
                Return True
            Case cstrAlarmCategory_Security
                Return True
            Case cstrAlarmCategory_Config
                Return True
        End Select

        ' Any other non-empty string, including a code with surrounding spaces such as " LIMIT",
        ' falls through to False, because no trimming is done.
        Return False
    End Function
End Module
