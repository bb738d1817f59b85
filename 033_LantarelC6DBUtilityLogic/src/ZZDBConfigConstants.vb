''' <summary>
''' Declares only constants, with no methods or state: the names of the config tables and their
''' columns, the XML node names held inside the XValue column, the stored procedures that read,
''' update and delete config entries, field lengths, config class names and lookup item names. The
''' lookup class names are joined at compile time from one base prefix. Several read procedures come
''' in pairs whose second member ends in AsXml.
''' </summary>
Module ZZDBConfigConstants

#Region "DB Constants: Table Name and Fields"

    ' ConfigData table
    Public Const cstrDBTable_ConfigData As String = "ConfigData"
    Public Const cstrDBTable_UserConfigData As String = "UserConfigData"
    ' ConfigData table field names
    Public Const cstrDBFieldName_ConfigData_RecordID As String = "RecordID"
    ''' <summary>
    ''' SiteID, RecordID and XValue here are the same text as the matching QA field name constants
    ''' in the data QA module.
    ''' </summary>
    Public Const cstrDBFieldName_ConfigData_SiteID As String = "SiteID"
    Public Const cstrDBFieldName_ConfigData_ConfigClass As String = "ConfigClass"
    Public Const cstrDBFieldName_ConfigData_XValue As String = "XValue"
    Public Const cstrDBFieldName_ConfigData_ModifiedBy As String = "ModifiedBy"
    Public Const cstrDBFieldName_ConfigData_ModDate As String = "ModDate"

    ' Note that "ReasonAction" entries CANNOT be edited;
    '  if the address (or text) is changed, then a NEW record is saved.
    ' ReasonAction field names in the XValue XML fields of the ConfigData table
    Public Const cstrDBXValueNodeName_Config_RA_Element_ReasonActionText As String = "ReasonActionText"
    ''' <summary>
    ''' The ForOccurrences constant holds the node name ValidForOccurrences, so the constant name
    ''' and the stored element name differ.
    ''' </summary>
    Public Const cstrDBXValueNodeName_Config_RA_Element_IsReason As String = "IsReason"
    Public Const cstrDBXValueNodeName_Config_RA_Element_ForOccurrences As String = "ValidForOccurrences"

    ' Note that "EventCustomTexts" entries are singular themselves (only one per tag addr/code pair) 
    '  and can be edited as a XValue field
    ' EventCustomTexts field names in the XValue XML fields of the ConfigData table
    Public Const cstrDBXValueNodeName_Config_Event_Element_CustomText As String = "CustomText"

    ' DB Stored Procedures
    Public Const cstrDBStoredProc_DeleteConfigDataAll As String = "csp_DeleteConfigDataAll"
    Public Const cstrDBStoredProc_DeleteConfigEntry As String = "csp_DeleteConfigEntry"
    Public Const cstrDBStoredProc_DeleteUserConfigDataAll As String = "csp_DeleteUserConfigDataAll"
    Public Const cstrDBStoredProc_DeleteUserConfigEntry As String = "csp_DeleteUserConfigEntry"
    Public Const cstrDBStoredProc_DeleteUserConfigLookup As String = "csp_DeleteUserConfigLookup"

    ' Config Stored Procedures
    Public Const cstrDBStoredProc_GetReasonsAndActions As String = "csp_GetReasonsAndActions"
    Public Const cstrDBStoredProc_GetEventCustomTexts As String = "csp_GetEventCustomTexts"
    ''' <summary>
    ''' Each read procedure from here to the end of this group has an AsXml twin whose name is the
    ''' plain name plus the AsXml suffix.
    ''' </summary>
    Public Const cstrDBStoredProc_GetConfigData As String = "csp_GetConfigData"
    Public Const cstrDBStoredProc_GetConfigDataAsXml As String = "csp_GetConfigDataAsXml"
    Public Const cstrDBStoredProc_GetUserConfigData As String = "csp_GetUserConfigData"
    Public Const cstrDBStoredProc_GetUserConfigDataAsXml As String = "csp_GetUserConfigDataAsXml"
    Public Const cstrDBStoredProc_GetConfigLookup As String = "csp_GetConfigLookup"
    Public Const cstrDBStoredProc_GetConfigLookupAsXml As String = "csp_GetConfigLookupAsXml"
    ''' <summary>
    ''' These procedure names carry a 3 suffix that the constant names lack, so a different
    ''' procedure can be targeted by changing only these strings.
    ''' </summary>
    Public Const cstrDBStoredProc_GetUserConfigLookup As String = "csp_GetUserConfigLookup3"
    Public Const cstrDBStoredProc_GetUserConfigLookupAsXml As String = "csp_GetUserConfigLookup3AsXml"

    Public Const cstrDBStoredProc_UpdateConfigEntry As String = "csp_UpdateConfigEntry"
    Public Const cstrDBStoredProc_UpdateConfigEntryMultiple As String = "csp_UpdateConfigEntryMultiple"
    Public Const cstrDBStoredProc_UpdateUserConfigEntry As String = "csp_UpdateUserConfigEntry"
    Public Const cstrDBStoredProc_UpdateUserConfigEntryMultiple As String = "csp_UpdateUserConfigEntryMultiple"
    ''' <summary>
    ''' ConfigX is the element name for a row carrying an XValue, and the constant name ties it to
    ''' the multiple-entry user config update.
    ''' </summary>
    Public Const cstrSPXmlNode_UpdateUserConfigEntryMultiple_RowNodeWithXValue As String = "ConfigX"

#End Region


#Region "DB Constants: Field Lengths"

    ' DB Field Lengths
    Public Const clngDBFieldLength_Config_Class As Integer = 50
    ''' <summary>
    ''' Both lengths are 50; the longest lookup class joined below, C5LOOKUP-ANALYZERINFO or
    ''' C5LOOKUP-CYLINDERINFO, is 21 characters.
    ''' </summary>
    Public Const clngDBFieldLength_Config_LookupItemName As Integer = 50

#End Region


#Region "Config Constants: DB queries, stored proc parameters"

    ' ConfigData filters for retrieving data
    Public Const clngParamDefUnitType As Long = 25

#End Region


#Region "Config Constants: Class Name and Fields"

    ' ConfigClass constant -- can vary between individual config settings tables
    Public Const cstrConfigClass_Lookup As String = "C5LOOKUP"

    ' ConfigClass Lookup fields
    Public Const cstrLookupFieldName_ItemName As String = "ItemName"
    ''' <summary>
    ''' The item value column is named Value and the description column Description, so these
    ''' strings, not the constant suffixes, are the field names.
    ''' </summary>
    Public Const cstrLookupFieldName_ItemValue As String = "Value"
    Public Const cstrLookupFieldName_ItemDesc As String = "Description"

    ' ConfigClass Lookup constants
    Public Const cstrConfigClass_Lookup_PID As String = cstrConfigClass_Lookup & "-PID"
    Public Const cstrConfigClass_Lookup_DMUSER As String = cstrConfigClass_Lookup & "-DMUSER"
    Public Const cstrConfigClass_Lookup_RGUSER As String = cstrConfigClass_Lookup & "-RGUSER"
    Public Const cstrConfigClass_Lookup_OEUSER As String = cstrConfigClass_Lookup & "-OEUSER"
    Public Const cstrConfigClass_Lookup_AnalyzerInfo As String = cstrConfigClass_Lookup & "-ANALYZERINFO"
    Public Const cstrConfigClass_Lookup_CylinderInfo As String = cstrConfigClass_Lookup & "-CYLINDERINFO"

    ' ConfigClass BreezeECMPS lookup fields
    Public Const cstrConfigClass_BreezeECMPS As String = "C5BREEZEECMPS"
    ''' <summary>
    ''' The item name field here is the same ItemName text as the lookup class item name field.
    ''' </summary>
    Public Const cstrBreezeECMPSFieldName_ItemName As String = "ItemName"
    Public Const cstrBreezeECMPSFieldName_DataSource As String = "DataSource"

#End Region


#Region "Config Constants: Lookup Item Names in DB"

    ''' <summary>
    ''' The creation item names use a colon between group and item, such as Creation:Date, while the
    ''' other names are single words.
    ''' </summary>
    Public Const cstrDataDBLookupItem_CreationDate As String = "Creation:Date"
    Public Const cstrDataDBLookupItem_CreationCedarVersion As String = "Creation:CedarVersion"
    Public Const cstrDataDBLookupItem_CreationSupportFilesVersion As String = "Creation:SupportFilesVersion"
    Public Const cstrDataDBLookupItem_LastAutoBackupDate As String = "LastAutoBackupDate"
    Public Const cstrDataDBLookupItem_EarliestDateToBackup As String = "EarliestDateToBackup"
    Public Const cstrDataDBLookupItem_CurrentCedarVersion As String = "CurrentCedarVersion"
    Public Const cstrDataDBLookupItem_CurrentSupportFilesVersion As String = "CurrentSupportFilesVersion"
    Public Const cstrDataDBLookupItem_Unit0Name As String = "Unit0Name"

#End Region


End Module
