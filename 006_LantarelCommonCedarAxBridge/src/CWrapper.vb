' Wraps one late-bound COM string-server object behind typed .NET methods that report COM failures
' as messages instead of exceptions. The constructor picks the ProgID from COMWrapperVersion and
' creates the object. Each query method follows the same steps. It throws if the wrapper is
' disposed, returns a default value when there is no object, and otherwise forwards the call. Any
' exception in that call becomes a raised error message and a default result. SetupIsOK and
' COMVersion report how construction went, and Dispose releases the object. The file also holds
' the version enum and a module of table, field, query-parameter, extension and category name
' constants.
Imports System.Runtime.InteropServices
Imports Lantarel.Common.General

''' <summary>
''' Check SetupIsOK after construction, because a failed CreateObject is reported through
''' MessageRaising and is not thrown.
''' </summary>
Public Class StringServerWrapper
     Implements IDisposable  'Allows cleanup of COM objects upon scope ending

    '=====================
    'Module of wrapper for
    ' CedarAPICOMClass code (for using Cedar 4 COM objects)
    '  and
    ' CDedarAPIC5ComClass code (for using Cedar 5 COM objects)

    Public Sub New(Optional ByVal version As COMWrapperVersion = COMWrapperVersion.Cedar4Wrapper)

        ' Aliases in COMWrapperVersion share the base values, so AccessDB (value 1) matches
        ' Cedar4Wrapper here and creates the CWrapperDN object, and C5_Wrapped (value 2) takes the
        ' second case.
        Select Case version
            Case COMWrapperVersion.Cedar4Wrapper
                Try
                    ' The version is stored before CreateObject so the Catch block can overwrite
                    ' it with Unknown. A failed creation therefore leaves COMVersion as Unknown
                    ' and SetupIsOK as False, and the constructor still returns normally.
                    mWrapperVersion = version
                    mSSWrapperCOM = CreateObject("CWrapperDN.StringServerWrapper")
                Catch ex As Exception
                    mSSWrapperCOM = Nothing
                    mWrapperVersion = COMWrapperVersion.Unknown
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0075", "Can't create COM object CWrapperDN.StringServerWrapper.", ex.Message)
                End Try
            Case COMWrapperVersion.Cedar5Wrapper
                Try
                    mWrapperVersion = version
                    mSSWrapperCOM = CreateObject("C5WrapperDN.StringServerWrapper")
                Catch ex As Exception
                    mSSWrapperCOM = Nothing
                    mWrapperVersion = COMWrapperVersion.Unknown
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0347", "Can't create COM object C5WrapperDN.StringServerWrapper.", ex.Message)
                End Try
            ' Only Unknown (0), or a value outside the enum, reaches this case; the constructor
            ' throws instead of building a wrapper with no object.
            Case Else
                mWrapperVersion = COMWrapperVersion.Unknown
                Throw New ArgumentOutOfRangeException
        End Select

    End Sub

    ''' <summary>
    ''' Late-bound object: each member call on it is resolved at run time, so a missing method or a
    ''' wrong argument count appears as an exception inside the calling method's Try block. Nothing
    ''' means creation failed or Dispose has run.
    ''' </summary>
    Private mSSWrapperCOM As Object
    ''' <summary>
    ''' Set once by Dispose; every public method except the two properties checks it first.
    ''' </summary>
    Private mIsDisposed As Boolean
    Private mWrapperVersion As COMWrapperVersion

    ''' <summary>
    ''' True only when CreateObject succeeded and Cleanup has not yet run.
    ''' </summary>
    Public ReadOnly Property SetupIsOK() As Boolean
        Get
            Return Not mSSWrapperCOM Is Nothing
        End Get
    End Property

    Public ReadOnly Property COMVersion() As COMWrapperVersion
        Get
            Return mWrapperVersion
        End Get
    End Property

    Private Sub Cleanup()
        ' The COM object is released here rather than left to garbage collection of its
        ' runtime callable wrapper. After this, SetupIsOK reads False.
        If mSSWrapperCOM IsNot Nothing AndAlso Marshal.IsComObject(mSSWrapperCOM) Then
            ' IsComObject is tested first because FinalReleaseComObject throws ArgumentException
            ' when given an object that is not a COM object.
            Marshal.FinalReleaseComObject(mSSWrapperCOM)
        End If
        mSSWrapperCOM = Nothing
    End Sub

    'Implement IDisposable interface
    Public Sub Dispose() Implements IDisposable.Dispose
        ' A second Dispose call does nothing, so the COM object is released at most once.
        If Not Me.mIsDisposed Then
            Cleanup()
            System.GC.SuppressFinalize(Me)
            mIsDisposed = True
        End If
    End Sub

    Public Function GetCedarReleaseNumber_Full() As String
        ' Disposal is checked before the Nothing test, so after Dispose a caller gets
        ' ObjectDisposedException, not the empty-string default that a failed construction gives.
        If Me.mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        Dim strReturn As String
        If mSSWrapperCOM Is Nothing Then Return ""
        Try
            ' The late-bound result is converted to String at run time, so a failed conversion
            ' lands in the same Catch as a failed COM call.
            strReturn = mSSWrapperCOM.GetCedarReleaseNumber_Full()
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0076", "Can't get GetCedarReleaseNumber_Full.", ex.Message)
            strReturn = ""
        End Try

        Return strReturn
    End Function

    Public Function GetCedarReleaseNumber_Short() As String
        If Me.mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        Dim strReturn As String
        If mSSWrapperCOM Is Nothing Then Return ""
        Try
            strReturn = mSSWrapperCOM.GetCedarReleaseNumber_Short()
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0077", "Can't get GetCedarReleaseNumber_Short.", ex.Message)
            strReturn = ""
        End Try

        Return strReturn
    End Function

    Public Function GetCedarReleaseNumber_MajorMinorNumber() As Integer
        If Me.mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        Dim iReturn As Integer
        ' A result of 0 covers both a missing object and a failed call, so the return value alone
        ' does not tell a caller which one happened.
        If mSSWrapperCOM Is Nothing Then Return 0
        Try
            iReturn = mSSWrapperCOM.GetCedarReleaseNumber_MajorMinorNumber()
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0078", "Can't get GetCedarReleaseNumber_MajorMinorNumber.", ex.Message)
            iReturn = 0
        End Try

        Return iReturn
    End Function

    Public Function GetCedarReleaseNumber_SupportFiles() As String
        If Me.mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        Dim strReturn As String
        If mSSWrapperCOM Is Nothing Then Return ""
        Try
            strReturn = mSSWrapperCOM.GetCedarReleaseNumber_SupportFiles()
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0079", "Can't get GetCedarReleaseNumber_SupportFiles.", ex.Message)
            strReturn = ""
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' userSelectedDahsID is filled through the ByRef argument of the late-bound call, which Visual
    ''' Basic copies back into the variable after the call returns.
    ''' </summary>
    Public Function GetDahsIDFromUser(ByVal initialDahsID As Integer, _
                                  ByRef userSelectedDahsID As Integer _
                                  ) As Boolean
        If Me.mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        Dim bReturn As Boolean
        ' When there is no object, userSelectedDahsID is left as the caller passed it.
        If mSSWrapperCOM Is Nothing Then Return False
        Try
            bReturn = mSSWrapperCOM.GetDahsIDFromUser(initialDahsID, userSelectedDahsID)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0080", "Call to GetDahsIDFromUser failed.", ex.Message)
            ' After a failed call the output falls back to the starting ID, so a caller that
            ' ignores the False result still holds a known ID.
            userSelectedDahsID = initialDahsID
            bReturn = False
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Overload with seven ByRef outputs after the ID. The compiler tells it apart from the
    ''' eight-output overload by argument count, and the COM method of the same name receives eight
    ''' arguments.
    ''' </summary>
    Public Function GetPathsForDahsID(ByVal dahsID As Integer, _
                                   ByRef dahsDesc As String, _
                                   ByRef cedarDir As String, _
                                   ByRef cedarSystemDir As String, _
                                   ByRef configDBName As String, _
                                   ByRef dataDBName As String, _
                                   ByRef selectedDahsIsRemote As Boolean, _
                                   ByRef userDBName As String _
                                   ) As Boolean
        If Me.mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        Dim bReturn As Boolean
        If mSSWrapperCOM Is Nothing Then Return False

        'Set values inside this module before calling Wrapper
        dahsDesc = ""
        cedarDir = ""
        cedarSystemDir = ""
        configDBName = ""
        dataDBName = ""
        userDBName = ""

        ' Clearing the strings first means any output the COM method leaves unset reads as empty
        ' and does not keep the caller's earlier value. selectedDahsIsRemote is not cleared here
        ' and keeps the caller's value unless the call sets it.
        Try
            bReturn = mSSWrapperCOM.GetPathsForDahsID( _
                                    dahsID, _
                                    dahsDesc, _
                                    cedarDir, _
                                    cedarSystemDir, _
                                    configDBName, _
                                    dataDBName, _
                                    selectedDahsIsRemote, _
                                    userDBName)
        Catch ex As Exception
            ' The ID is passed as extra detail, so for dahsID 12 the message carries "DahsID=12".
            ' Every output, including the Boolean, is reset so that a failure returns no partial
            ' values.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0081", "Call to GetPathsForDahsID failed.", ex.Message, "DahsID=" & dahsID)
            dahsDesc = ""
            cedarDir = ""
            cedarSystemDir = ""
            configDBName = ""
            dataDBName = ""
            selectedDahsIsRemote = False
            userDBName = ""
            bReturn = False
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Overload with eight ByRef outputs after the ID; the COM method of the same name receives
    ''' nine arguments here.
    ''' </summary>
    Public Function GetPathsForDahsID(ByVal dahsID As Integer, _
                                   ByRef dahsDesc As String, _
                                   ByRef cedarDir As String, _
                                   ByRef cedarSystemDir As String, _
                                   ByRef alarmConnection As String, _
                                   ByRef configConnection As String, _
                                   ByRef dataConnection As String, _
                                   ByRef datashorttermConnection As String, _
                                   ByRef realtimeConnection As String _
                                   ) As Boolean
        If Me.mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        Dim bReturn As Boolean
        If mSSWrapperCOM Is Nothing Then Return False

        'Set values inside this module before calling Wrapper
        dahsDesc = ""
        cedarDir = ""
        cedarSystemDir = ""
        alarmConnection = ""
        configConnection = ""
        dataConnection = ""
        datashorttermConnection = ""
        realtimeConnection = ""

        Try
            bReturn = mSSWrapperCOM.GetPathsForDahsID( _
                                    dahsID, _
                                    dahsDesc, _
                                    cedarDir, _
                                    cedarSystemDir, _
                                    alarmConnection, _
                                    configConnection, _
                                    dataConnection, _
                                    datashorttermConnection, _
                                    realtimeConnection)
        Catch ex As Exception
            ' Same failure handling as the other overload, under its own message code; every
            ' connection string is reset to empty.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0189", "Call to GetPathsForDahsID failed.", ex.Message, "DahsID=" & dahsID)
            dahsDesc = ""
            cedarDir = ""
            cedarSystemDir = ""
            alarmConnection = ""
            configConnection = ""
            dataConnection = ""
            datashorttermConnection = ""
            realtimeConnection = ""
            bReturn = False
        End Try

        Return bReturn
    End Function

    Public Function IsFactoryComputer() As Boolean
        If Me.mIsDisposed Then
            Throw New ObjectDisposedException(TypeName(Me))
        End If

        Dim displayKey As Boolean
        ' False comes back for a missing object, a failed call or a False COM result, and the
        ' caller cannot tell these apart.
        If mSSWrapperCOM Is Nothing Then Return False
        Try
            displayKey = mSSWrapperCOM.IsFactoryComputer()
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0082", "Call to IsFactoryComputer failed.", ex.Message)
            displayKey = False
        End Try
        Return displayKey
    End Function
End Class

#Region "Cedar Enums"

''' <summary>
''' Only three distinct values exist: Unknown 0, Cedar4Wrapper 1 and Cedar5Wrapper 2, and every
''' other member is an alias of one of the last two. Because aliases share a value, turning a member
''' into text may give any of the names with that value, so compare values, not names.
''' </summary>
Public Enum COMWrapperVersion
    Unknown
    Cedar4Wrapper
    Cedar5Wrapper
    C4_Wrapped = Cedar4Wrapper
    AccessDB = Cedar4Wrapper
    CeDAR4 = Cedar4Wrapper
    eDIWrapperv1_0 = Cedar4Wrapper
    C5_Wrapped = Cedar5Wrapper
    CedsDInterface = Cedar5Wrapper
    CemsLTS1 = Cedar5Wrapper
    VB6COM = Cedar5Wrapper
    WrapperNew = Cedar5Wrapper
    CeDAR5 = Cedar5Wrapper
    eDIWrapperv2_0 = Cedar5Wrapper
    RG3 = Cedar5Wrapper
    CedarAxBridge20 = Cedar5Wrapper
    Access2000_XP_Version = Cedar4Wrapper
    Access2007_AccDB_Version = Cedar5Wrapper
End Enum

#End Region

#Region "General Constants"

''' <summary>
''' Each constant is a literal identifier, so changing its text changes which table, field, query or
''' file type it refers to.
''' </summary>
Module CedarConstants
    ''' <summary>
    ''' Unit numbers run from 0 to 19 inclusive, which gives twenty values.
    ''' </summary>
    Public Const cMinUnitNumber As Integer = 0
    Public Const cMaxUnitNumber As Integer = 19

    Public Const cConfigDBTable_BreezeECMPS As String = "BreezeECMPS"
    Public Const cConfigDBField_BreezeECMPSItemName As String = "ItemName"
    Public Const cConfigDBField_BreezeECMPSDataSource As String = "DataSource"

    ''' <summary>
    ''' Extensions have no leading dot, so a full filename needs one added: name &amp; "." &amp;
    ''' cstrFilenameExt_DataDB gives name.ced.
    ''' </summary>
    Public Const cstrFilenameExt_DataDB As String = "ced"
    Public Const cstrFilenameExt_ConfigDB As String = "cec"
    Public Const cstrFilenameExt_UserDB As String = "ceu"
    Public Const cstrFilenameExt_AuditDB As String = "cea"
    Public Const cstrFilenameExt_TempFile As String = "cet"

#Region "Data DB"

    Public Const cstrDataDBTable_Cals As String = "Calibration"
    Public Const cstrDataDBQuery_LatestCals As String = "Calibrations_Latest7"

    'Query parameter names
    Public Const cstrDataDBQueryParam_CalStartDate As String = "StartTime_param"
    Public Const cstrDataDBQueryParam_CalEndDate As String = "EndTime_param"
    Public Const cstrDataDBQueryParam_CalPID As String = "PID_param"

    'Fieldnames
    Public Const cstrDataDBField_CalRecordID As String = "CalibrationID"
    Public Const cstrDataDBField_CalParamID As String = "PID"
    Public Const cstrDataDBField_CalCalParamID As String = "CalPID"
    ''' <summary>
    ''' The same "TStamp" text also appears in the CGALin and CGALinGasInj constants, so a change to
    ''' one of them does not carry over to the others.
    ''' </summary>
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
    Public Const cstrDataDBField_CalFailOOC5Days As String = "FailOOC5Day"
    Public Const cstrDataDBField_CalManual As String = "Manual"
    Public Const cstrDataDBField_CalOnlineStatus As String = "Online"

    'CDMA Fieldnames
    Public Const cstrDataDBField_CalCID As String = "CID"
    Public Const cstrDataDBField_CalMID As String = "MID"
    Public Const cstrDataDBField_CalCreationTime As String = "DahsTStamp"
    Public Const cstrDataDBField_CalInjEndTime As String = "InjectionEndTStamp"
    Public Const cstrDataDBField_CalCylinderID As String = "CylinderID"
    Public Const cstrDataDBField_CalCylinderExpDate As String = "CylinderExpDate"
    Public Const cstrDataDBField_CalCylinderVendorID As String = "CylinderVendorID"
    Public Const cstrDataDBField_CalGasTypeCode As String = "GasTypeCode"
    Public Const cstrDataDBField_CalFailExpiredCylinder As String = "FailExpiredCylinder"

    'CGALin table
    Public Const cstrDataDBTable_CGALin As String = "CGALin"
    ''' <summary>
    ''' "RecordID" is the text of both this constant and cstrDataDBField_CGALinGasInjRecID, one for
    ''' each table.
    ''' </summary>
    Public Const cstrDataDBField_CGARecID As String = "RecordID"
    Public Const cstrDataDBField_CGALinPID As String = "CGALinPID"
    Public Const cstrDataDBField_CGAParamPID As String = "ParamPID"
    Public Const cstrDataDBField_CGATStamp As String = "TStamp"
    Public Const cstrDataDBField_CGAInstrSpan As String = "InstrSpan"
    Public Const cstrDataDBField_CGAAnaScale As String = "AnalyzerScale" 'int -- matches CalAnalyzerScale enum
    Public Const cstrDataDBField_CGATestType As String = "TestType" 'int
    Public Const cstrDataDBField_CGAIsAborted As String = "IsAborted" 'Boolean T /F
    Public Const cstrDataDBField_CGAReasons As String = "Reasons"
    Public Const cstrDataDBField_CGAModel As String = "Model" 'Analyzer settings
    ''' <summary>
    ''' The manufacturer is held in a field named "Type", so the constant's name and its text
    ''' differ.
    ''' </summary>
    Public Const cstrDataDBField_CGAManufacturer As String = "Type"
    Public Const cstrDataDBField_CGASerialNum As String = "SerialNum"
    Public Const cstrDataDBField_CGAORIS As String = "ORISCode" 'Id settings
    Public Const cstrDataDBField_CGACompID As String = "CompID"
    Public Const cstrDataDBField_CGASysID As String = "SysID"
    Public Const cstrDataDBField_CGACylIDLow As String = "CylIDL" 'Cyl Settings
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

    'CGALinGasInj table
    Public Const cstrDataDBTable_CGALinGasInj As String = "CGALinGasInj"
    Public Const cstrDataDBField_CGALinGasInjRecID As String = "RecordID"
    Public Const cstrDataDBField_CGALinRecID As String = "CGALinRecID"
    Public Const cstrDataDBField_CGAGasRunNum As String = "RunNum"
    Public Const cstrDataDBField_CGAInjTStamp As String = "TStamp"
    Public Const cstrDataDBField_CGAGasLevel As String = "GasLevel"
    Public Const cstrDataDBField_CGAGasRefVal As String = "RefVal"
    Public Const cstrDataDBField_CGAGasCEMS As String = "CEMSResponse"

#End Region

#Region "Config DB"
    Public Const cConfigDBTable_NJEEMPR As String = "NJEEMPR"
    Public Const cConfigDBField_NJEEMPRUNITID As String = "UnitID"
    Public Const cConfigDBField_NJEEMPRDESTINATION As String = "Destination"
    Public Const cConfigDBField_NJEEMPROPERATION As String = "Operation"
    Public Const cConfigDBField_NJEEMPRARGUMENTS As String = "Arguments"
    Public Const cConfigDBField_NJEEMPRDESCRIPTION As String = "Description"

    ''' <summary>
    ''' The group numbers come in threes: each base is followed by the next two integers (460 to
    ''' 462, 470 to 472).
    ''' </summary>
    Public Const cPIDGroupNumber_FdFactor As Integer = 460
    Public Const cPIDGroupNumber_FdFactor1 As Integer = 461
    Public Const cPIDGroupNumber_FdFactor2 As Integer = 462

    Public Const cPIDGroupNumber_FcFactor As Integer = 470
    Public Const cPIDGroupNumber_FcFactor1 As Integer = 471
    Public Const cPIDGroupNumber_FcFactor2 As Integer = 472
#End Region

#Region "Coordination with C5 part"


    Public Const cstrC5AlarmCategory_CEMS As String = "CEMS"
    Public Const cstrC5AlarmCategory_Status As String = "STATUS"
    Public Const cstrC5AlarmCategory_Limit As String = "LIMIT"
    Public Const cstrC5AlarmCategory_Comm As String = "COMM"
    Public Const cstrC5AlarmCategory_DAS As String = "DAS"
    ''' <summary>
    ''' The text here is "BACKUP" and not the constant's suffix DBBackup; every category string is
    ''' upper case.
    ''' </summary>
    Public Const cstrC5AlarmCategory_DBBackup As String = "BACKUP"
    Public Const cstrC5AlarmCategory_Security As String = "SECURITY"
    Public Const cstrC5AlarmCategory_Config As String = "CONFIG"

#End Region

End Module

#End Region
