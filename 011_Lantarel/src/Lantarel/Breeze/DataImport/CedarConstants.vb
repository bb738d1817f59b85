' Gathers the fixed names and numbers the data import code uses to reach its databases: table,
' query, parameter and column names, file extensions, a unit number range, parameter group numbers
' and alarm category strings. Every member is a compile-time constant, so callers build queries
' and file names from these values rather than from literals. Many column names repeat across
' tables, so a name alone does not say which table it belongs to.
Namespace Lantarel.Breeze.DataImport

    Module CedarConstants
        'Basic scale values
        Public Const cMinUnitNumber As Integer = 0 'Supports 0 to 19
        Public Const cMaxUnitNumber As Integer = 19

        ''' <summary>
        ''' The BreezeECMPS table in the configuration database, with the two columns that follow.
        ''' </summary>
        Public Const cConfigDBTable_BreezeECMPS As String = "BreezeECMPS"
        Public Const cConfigDBField_BreezeECMPSItemName As String = "ItemName"
        Public Const cConfigDBField_BreezeECMPSDataSource As String = "DataSource"

        ''' <summary>
        ''' These extensions have no leading dot, so a caller building a file name must add the
        ''' separator itself.
        ''' </summary>
        Public Const cstrFilenameExt_DataDB As String = "ced"
        Public Const cstrFilenameExt_ConfigDB As String = "cec"
        Public Const cstrFilenameExt_UserDB As String = "ceu"
        Public Const cstrFilenameExt_AuditDB As String = "cea"
        Public Const cstrFilenameExt_TempFile As String = "cet"

        'Some common constants for various data access areas (not necessarily unique in DB)
        Public Const cstrDataDBTable_Cals As String = "Calibration"


        ''' <summary>
        ''' This query takes the three parameters named below, a start time, an end time and a PID;
        ''' the value strings must match the query's own parameter names exactly.
        ''' </summary>
        Public Const cstrDataDBQuery_LatestCals As String = "Calibrations_Latest7"

        Public Const cstrDataDBQueryParam_CalStartDate As String = "StartTime_param"
        Public Const cstrDataDBQueryParam_CalEndDate As String = "EndTime_param"
        Public Const cstrDataDBQueryParam_CalPID As String = "PID_param"


        ''' <summary>
        ''' Columns of the Calibration table. Some constant names differ from their column text:
        ''' CalTime maps to TStamp and CalScale to AnalyzerScale.
        ''' </summary>
        Public Const cstrDataDBField_CalRecordID As String = "CalibrationID"
        Public Const cstrDataDBField_CalParamID As String = "PID"
        ''' <summary>
        ''' A second PID column, distinct from the plain PID column on the line above.
        ''' </summary>
        Public Const cstrDataDBField_CalCalParamID As String = "CalPID"
        Public Const cstrDataDBField_CalTime As String = "TStamp"
        Public Const cstrDataDBField_CalRegs As String = "Regs"
        Public Const cstrDataDBField_CalScale As String = "AnalyzerScale"
        Public Const cstrDataDBField_CalGasLevel As String = "GasLevel"
        Public Const cstrDataDBField_CalRefValue As String = "RefValue"
        Public Const cstrDataDBField_CalMeasValue As String = "MeasValue"
        Public Const cstrDataDBField_CalAllowableDrift As String = "AllowableDrift"
        Public Const cstrDataDBField_CalAbsoluteDrift As String = "AbsoluteDrift"
        Public Const cstrDataDBField_CalInstSpan As String = "InstrumentSpan"


        Public Const cstrDataDBField_CalFailAbove As String = "FailAbove"
        Public Const cstrDataDBField_CalFailBelow As String = "FailBelow"
        Public Const cstrDataDBField_CalFailOOC As String = "FailOOC"
        ''' <summary>
        ''' The constant name ends in Days, but the column text is the singular FailOOC5Day.
        ''' </summary>
        Public Const cstrDataDBField_CalFailOOC5Days As String = "FailOOC5Day"

        Public Const cstrDataDBField_CalManual As String = "Manual"
        Public Const cstrDataDBField_CalOnlineStatus As String = "Online"

        Public Const cstrDataDBField_CalCID As String = "CID"
        Public Const cstrDataDBField_CalMID As String = "MID"
        ''' <summary>
        ''' The constant name says CreationTime, but the column read is DahsTStamp.
        ''' </summary>
        Public Const cstrDataDBField_CalCreationTime As String = "DahsTStamp"
        Public Const cstrDataDBField_CalInjEndTime As String = "InjectionEndTStamp"

        Public Const cstrDataDBField_CalCylinderID As String = "CylinderID"
        Public Const cstrDataDBField_CalCylinderExpDate As String = "CylinderExpDate"
        Public Const cstrDataDBField_CalCylinderVendorID As String = "CylinderVendorID"
        Public Const cstrDataDBField_CalGasTypeCode As String = "GasTypeCode"
        Public Const cstrDataDBField_CalFailExpiredCylinder As String = "FailExpiredCylinder"

        ''' <summary>
        ''' Columns of the CGALin table. RecordID, TStamp and AnalyzerScale reuse the same text as
        ''' columns in other tables.
        ''' </summary>
        Public Const cstrDataDBTable_CGALin As String = "CGALin"
        Public Const cstrDataDBField_CGARecID As String = "RecordID"
        Public Const cstrDataDBField_CGALinPID As String = "CGALinPID"
        Public Const cstrDataDBField_CGAParamPID As String = "ParamPID"
        Public Const cstrDataDBField_CGATStamp As String = "TStamp"
        Public Const cstrDataDBField_CGAInstrSpan As String = "InstrSpan"
        Public Const cstrDataDBField_CGAAnaScale As String = "AnalyzerScale"
        Public Const cstrDataDBField_CGATestType As String = "TestType"
        Public Const cstrDataDBField_CGAIsAborted As String = "IsAborted"
        Public Const cstrDataDBField_CGAReasons As String = "Reasons"
        Public Const cstrDataDBField_CGAModel As String = "Model"
        ''' <summary>
        ''' The constant is named for a manufacturer, but the column it refers to is called Type.
        ''' </summary>
        Public Const cstrDataDBField_CGAManufacturer As String = "Type"
        Public Const cstrDataDBField_CGASerialNum As String = "SerialNum"
        Public Const cstrDataDBField_CGAORIS As String = "ORISCode"
        Public Const cstrDataDBField_CGACompID As String = "CompID"
        Public Const cstrDataDBField_CGASysID As String = "SysID"
        ''' <summary>
        ''' Cylinder data comes as low, mid and high triplets. ID, vendor and gas code columns end
        ''' in L, M or H, while the expiry date columns put Low, Mid or High in the middle of the
        ''' name.
        ''' </summary>
        Public Const cstrDataDBField_CGACylIDLow As String = "CylIDL"
        Public Const cstrDataDBField_CGACylIDMid As String = "CylIDM"
        Public Const cstrDataDBField_CGACylIDHigh As String = "CylIDH"
        Public Const cstrDataDBField_CGACylExpDateLow As String = "CylLowExpDate"
        Public Const cstrDataDBField_CGACylExpDateMid As String = "CylMidExpDate"
        Public Const cstrDataDBField_CGACylExpDateHigh As String = "CylHighExpDate"
        Public Const cstrDataDBField_CGACylVendorLow As String = "CylVendIDL"
        Public Const cstrDataDBField_CGACylVendorMid As String = "CylVendIDM"
        Public Const cstrDataDBField_CGACylVendorHigh As String = "CylVendIDH"
        Public Const cstrDataDBField_CGACylGasCodeLow As String = "CylGasCodeL"
        Public Const cstrDataDBField_CGACylGasCodeMid As String = "CylGasCodeM"
        Public Const cstrDataDBField_CGACylGasCodeHigh As String = "CylGasCodeH"

        ''' <summary>
        ''' Columns of the CGALinGasInj table. Its own key is also named RecordID, the same text as
        ''' CGALin's key.
        ''' </summary>
        Public Const cstrDataDBTable_CGALinGasInj As String = "CGALinGasInj"
        Public Const cstrDataDBField_CGALinGasInjRecID As String = "RecordID"
        ''' <summary>
        ''' This column name is CGALinRecID, which differs from CGALin's own key column, RecordID.
        ''' </summary>
        Public Const cstrDataDBField_CGALinRecID As String = "CGALinRecID"

        Public Const cstrDataDBField_CGAGasRunNum As String = "RunNum"
        ''' <summary>
        ''' Another column named TStamp, the same text used in the Calibration and CGALin tables.
        ''' </summary>
        Public Const cstrDataDBField_CGAInjTStamp As String = "TStamp"
        Public Const cstrDataDBField_CGAGasLevel As String = "GasLevel"
        Public Const cstrDataDBField_CGAGasRefVal As String = "RefVal"
        Public Const cstrDataDBField_CGAGasCEMS As String = "CEMSResponse"

        'Strings are determined by history of application releases
        Public Const cConfigDBTable_NJEEMPR As String = "NJEEMPR"
        ''' <summary>
        ''' Columns of the NJEEMPR configuration table named above.
        ''' </summary>
        Public Const cConfigDBField_NJEEMPRUNITID As String = "UnitID"
        Public Const cConfigDBField_NJEEMPRDESTINATION As String = "Destination"
        Public Const cConfigDBField_NJEEMPROPERATION As String = "Operation"
        Public Const cConfigDBField_NJEEMPRARGUMENTS As String = "Arguments"
        Public Const cConfigDBField_NJEEMPRDESCRIPTION As String = "Description"

        ''' <summary>
        ''' Each factor group has a base number followed by the next two consecutive numbers, for
        ''' example 460, 461 and 462.
        ''' </summary>
        Public Const cPIDGroupNumber_FdFactor As Integer = 460
        Public Const cPIDGroupNumber_FdFactor1 As Integer = 461
        Public Const cPIDGroupNumber_FdFactor2 As Integer = 462

        Public Const cPIDGroupNumber_FcFactor As Integer = 470
        Public Const cPIDGroupNumber_FcFactor1 As Integer = 471
        Public Const cPIDGroupNumber_FcFactor2 As Integer = 472


        ''' <summary>
        ''' Alarm category values are all uppercase words.
        ''' </summary>
        Public Const cstrC5AlarmCategory_CEMS As String = "CEMS"
        Public Const cstrC5AlarmCategory_Status As String = "STATUS"
        Public Const cstrC5AlarmCategory_Limit As String = "LIMIT"
        Public Const cstrC5AlarmCategory_Comm As String = "COMM"
        Public Const cstrC5AlarmCategory_DAS As String = "DAS"
        ''' <summary>
        ''' The constant is named DBBackup, but the stored text is just BACKUP.
        ''' </summary>
        Public Const cstrC5AlarmCategory_DBBackup As String = "BACKUP"
        Public Const cstrC5AlarmCategory_Security As String = "SECURITY"
        Public Const cstrC5AlarmCategory_Config As String = "CONFIG"

    End Module

End Namespace
