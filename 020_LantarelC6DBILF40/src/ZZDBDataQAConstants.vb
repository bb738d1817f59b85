Option Explicit On
Option Strict On

''' <summary>
''' Collects the names and code strings that QA data access code passes to or compares against the
''' database. These are stored procedure names, column names and string parameter sizes, the XML
''' element names found inside the XValue field, and the uppercase codes stored for test type,
''' scale, gas level, regulation and result. Every value is a compile-time constant, and every code
''' is uppercase. IsQARegsRecognized is the one method, and it checks a regulation code against the
''' regulation constants after uppercasing it. Friend keeps all of it inside this assembly.
''' </summary>
Friend Module ZZDBDataQAConstants

#Region " QA -- Generic Stored Proc Names "

    ''' <summary>
    ''' The constant and procedure names differ here: the plain daily read calls csp_GetQADaily2.
    ''' Procedure names are strings, so a mismatch with the database shows up only at run time.
    ''' </summary>
    Public Const cstrDBStoredProc_GetQADaily As String = "csp_GetQADaily2"
    ''' <summary>
    ''' For both daily and combined reads, the constant ends in ByTagLists while the procedure name
    ''' ends in _TagLists.
    ''' </summary>
    Public Const cstrDBStoredProc_GetQADailyByTagLists As String = "csp_GetQADaily_TagLists"
    Public Const cstrDBStoredProc_GetQADaily1Guid As String = "csp_GetQADaily1Guid"
    Public Const cstrDBStoredProc_GetQADailyCount As String = "csp_GetQADailyCount"
    Public Const cstrDBStoredProc_GetQADailyLatest As String = "csp_GetQADailyLatest"
    Public Const cstrDBStoredProc_GetQADailyEarliest As String = "csp_GetQADailyEarliest"
    Public Const cstrDBStoredProc_GetQADailyCombinedTop As String = "csp_GetQADailyCombinedTop"
    Public Const cstrDBStoredProc_GetQADailyCombinedByTagList As String = "csp_GetQADailyCombined_TagLists"

    ''' <summary>
    ''' Test reads mirror the daily reads, plus an AsXml variant whose output uses the root and
    ''' record element names below. Unlike the daily group, there is no Count or Combined variant.
    ''' </summary>
    Public Const cstrDBStoredProc_GetQATests As String = "csp_GetQATests"
    Public Const cstrDBStoredProc_GetQATestsAsXml As String = "csp_GetQATestsAsXml"
    Public Const cstrDBStoredProc_GetQATestsByTagLists As String = "csp_GetQATests_TagLists"
    Public Const cstrDBStoredProc_GetQATests1Guid As String = "csp_GetQATests1Guid"
    Public Const cstrDBStoredProc_GetQATestsLatest As String = "csp_GetQATestsLatest"
    Public Const cstrDBStoredProc_GetQATestsEarliest As String = "csp_GetQATestsEarliest"

    ''' <summary>
    ''' Update and delete each come as a pair, one procedure for daily records and one for test
    ''' records.
    ''' </summary>
    Public Const cstrDBStoredProc_UpdateQADaily As String = "csp_UpdateQADaily"
    Public Const cstrDBStoredProc_UpdateQATest As String = "csp_UpdateQATest"

    Public Const cstrDBStoredProc_DeleteQADaily As String = "csp_DeleteQADaily"
    Public Const cstrDBStoredProc_DeleteQATest As String = "csp_DeleteQATest"

#End Region

    ''' <summary>
    ''' Root and per-record element names for the XML returned by the AsXml procedure names above.
    ''' </summary>
    Public Const cstrDBFieldName_QADataXmlRoot As String = "QARecords"
    ''' <summary>
    ''' XML element names are case-sensitive, so these strings must match the returned XML exactly,
    ''' not just after uppercasing.
    ''' </summary>
    Public Const cstrDBFieldName_QADataXmlRecordNode As String = "QARecord"

#Region " QA -- Field Lengths "

    ''' <summary>
    ''' Maximum lengths, as sizes for string parameters of the matching QA fields below.
    ''' </summary>
    Public Const clngDBFieldLength_QA_Parameter As Integer = 20
    ''' <summary>
    ''' The TestType length is 30, and the longest test type code below,
    ''' C5PROCEDURE6CGAHCLEXTRACTIVE, has 28 characters. A new code longer than 30 would exceed the
    ''' parameter size.
    ''' </summary>
    Public Const clngDBFieldLength_QA_SpanScale As Integer = 10
    Public Const clngDBFieldLength_QA_TestType As Integer = 30
    Public Const clngDBFieldLength_QA_Result As Integer = 30

#End Region

#Region " QA -- Field Names for Combined Daily, Linearity, and CGA"

    ''' <summary>
    ''' Column names are strings, so a rename has to be matched by hand against the returned
    ''' columns.
    ''' </summary>
    Public Const cstrDBFieldName_QA_SiteID As String = "SiteID"
    Public Const cstrDBFieldName_QA_RecordID As String = "RecordID"
    Public Const cstrDBFieldName_QA_QAStartDate As String = "QAStartDate"
    Public Const cstrDBFieldName_QA_QAEndDate As String = "QAEndDate"

    Public Const cstrDBFieldName_QA_TagID As String = "TagID"
    Public Const cstrDBFieldName_QA_SourceTagID As String = "SourceTagID"

    ''' <summary>
    ''' These four string columns are the ones sized by the lengths above. For example, SINGLE is 6
    ''' characters against the SpanScale size of 10, and FAIL is 4 against the Result size of 30.
    ''' </summary>
    Public Const cstrDBFieldName_QA_Parameter As String = "Parameter"
    Public Const cstrDBFieldName_QA_SpanScale As String = "SpanScale"
    Public Const cstrDBFieldName_QA_TestType As String = "TestType"
    Public Const cstrDBFieldName_QA_Result As String = "Result"

    ''' <summary>
    ''' Holds the XML whose element names are listed in the next two regions.
    ''' </summary>
    Public Const cstrDBFieldName_QA_XValue As String = "XValue"

#End Region

#Region " QA -- XML Node Names for XValue Calibration Items "

    ''' <summary>
    ''' Several names repeat across the calibration, linearity, injection and protocol gas groups
    ''' (BasisTStamp, GasLevel, CylinderID, Regs), so the group a node belongs to comes from its
    ''' parent element, not its name.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Cal_Element_BasisTStamp As String = "BasisTStamp"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_DASWriteTStamp As String = "DASWriteTStamp"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_WriteTriggeredBy As String = "WriteTriggeredBy"
    ''' <summary>
    ''' InjEndTime belongs only to the calibration group. Linearity injections use StartTime and
    ''' EndTime instead.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Cal_Element_InjEndTime As String = "InjEndTime"
    ''' <summary>
    ''' The trailing note uses mixed case, but the gas level constants below are uppercase, so
    ''' comparing against them needs a case-insensitive match.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Cal_Element_GasLevel As String = "GasLevel"    'Zero, Mid, High
    Public Const cstrDBXValueNodeName_QA_Cal_Element_Manual As String = "Manual"        'True, False
    Public Const cstrDBXValueNodeName_QA_Cal_Element_RefValue As String = "RefValue"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_MeasValue As String = "MeasValue"
    ''' <summary>
    ''' The constant name says OnlineStatus, but the element name is Online. XML lookups use the
    ''' string, not the constant name.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Cal_Element_OnlineStatus As String = "Online"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_AllowableDrift As String = "AllowableDrift"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_FailOOC As String = "FailOOC"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_FailOOC5Day As String = "FailOOC5Day"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_FailExpiredCylinder As String = "FailExpiredCylinder"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_FailAbove As String = "FailAbove"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_FailBelow As String = "FailBelow"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_InstSpan As String = "InstSpan"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_CID As String = "CID"             'Cal ID
    Public Const cstrDBXValueNodeName_QA_Cal_Element_MID As String = "MID"             'Manual ID
    Public Const cstrDBXValueNodeName_QA_Cal_Element_PadepLMESE As String = "PadepLMESE"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_Regs As String = "Regs"

    ''' <summary>
    ''' A calibration keeps its cylinder details directly in its own group, using a Cylinder prefix.
    ''' Linearity keeps them per level under ProtocolGas, where the type element is GasTypeCode
    ''' without the prefix.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Cal_Element_CylinderGasTypeCode As String = "CylinderGasTypeCode"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_CylinderVendorID As String = "CylinderVendorID"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_CylinderID As String = "CylinderID"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_CylinderExpDate As String = "CylinderExpDate"


#End Region

#Region " QA -- XML Node Names for XValue Linearity Items "

    ''' <summary>
    ''' These items describe the whole linearity test. Per-run values sit under Injection, and
    ''' per-level cylinder data under ProtocolGas.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_IsAborted As String = "IsAborted"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_IsGracePeriod As String = "IsGracePeriod"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Reasons As String = "Reasons"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_AnalyzerManufacturer As String = "AnalyzerManufacturer"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_AnalyzerModel As String = "AnalyzerModel"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_AnalyzerSerialNumber As String = "AnalyzerSerialNumber"
    ''' <summary>
    ''' InstSpan, Regs, CID, BasisTStamp, DASWriteTStamp and WriteTriggeredBy have the same strings
    ''' as their calibration counterparts, so either constant finds the same element.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_InstSpan As String = "InstSpan"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Regs As String = "Regs"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_CID As String = "CID"                     'Cal ID
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_BasisTStamp As String = "BasisTStamp"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_DASWriteTStamp As String = "DASWriteTStamp"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_WriteTriggeredBy As String = "WriteTriggeredBy"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_NoRefChecks As String = "NoRefChecks"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_PresurveyValue As String = "PresurveyValue"

    '   Injection(i)  See Below for details
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_InjectionRoot As String = "Injection"
    ''' <summary>
    ''' These are the children of one Injection element. Because Injection repeats, the same child
    ''' names appear once per injection.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_RunNumber As String = "RunNumber"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_StartTime As String = "StartTime"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_EndTime As String = "EndTime"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_BasisTStamp As String = "BasisTStamp"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_GasLevel As String = "GasLevel"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_RefValue As String = "RefValue"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_MeasValue As String = "MeasValue"

    ''' <summary>
    ''' Holds the cylinder details for one gas level, keyed by the GasLevel child.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtocolGasRoot As String = "ProtocolGas"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_GasLevel As String = "GasLevel"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_GasTypeCode As String = "GasTypeCode"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_CylinderVendorID As String = "CylinderVendorID"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_CylinderID As String = "CylinderID"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_CylinderExpDate As String = "CylinderExpDate"
    ''' <summary>
    ''' CylinderGasValue has no counterpart among the calibration cylinder elements.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_CylinderGasValue As String = "CylinderGasValue"


#End Region

#Region " QA -- Test Types "

    ''' <summary>
    ''' The C5 test type codes are stored in the TestType field, so changing a value breaks matching
    ''' against rows already written.
    ''' </summary>
    Public Const cstrQATestType_CGA As String = "C5CGA"
    Public Const cstrQATestType_CGA3x3 As String = "C5CGA3X3"
    Public Const cstrQATestType_Linearity As String = "C5LINEARITY"
    Public Const cstrQATestType_Linearity3x5 As String = "C5LINEARITY3X5"
    Public Const cstrQATestType_CGT As String = "C5CGT"
    Public Const cstrQATestType_SCAQMD218Linearity As String = "C5SCAQMD218LINEARITY"
    Public Const cstrQATestType_PadepLinearity As String = "C5PADEPLINEARITY"
    Public Const cstrQATestType_PadepOpacity As String = "C5PADEPOPACITY"
    Public Const cstrQATestType_Part60PS1Opacity As String = "C5PS1OPACITY"
    Public Const cstrQATestType_Part60Proc3Opacity As String = "C5PROCEDURE3OPACITY"
    Public Const cstrQATestType_AlbertaCGA As String = "C5ALBERTACGA"

    ''' <summary>
    ''' Every test type code starts with C5. The PS9 code adds a PAT suffix that is not in the
    ''' constant name.
    ''' </summary>
    Public Const cstrQATestType_Part60PS9 As String = "C5PS9PAT"

    Public Const cstrQATestType_Part60Proc6CGAHClExtractive As String = "C5PROCEDURE6CGAHCLEXTRACTIVE"


    ''' <summary>
    ''' Comma-separated lists built from the test type codes above; a new test type must be added
    ''' here by hand, since the lists are not derived from the constants.
    ''' </summary>
    Public Const cstrQATestTypeList_AllQA As String = "C5CGA,C5CGA3X3,C5LINEARITY,C5LINEARITY3X5,C5CGT,C5SCAQMD218LINEARITY,C5PADEPLINEARITY,C5PADEPOPACITY,C5PS1OPACITY,C5PROCEDURE3OPACITY,C5ALBERTACGA,,C5PROCEDURE6CGAHCLEXTRACTIVE,C5PS9PAT"
    ''' <summary>
    ''' Holds exactly the same text as the AllQA list above. Adding a test type to only one of them
    ''' makes the two lists differ.
    ''' </summary>
    Public Const cstrQATestTypeList_AllCGALinearity As String = "C5CGA,C5CGA3X3,C5LINEARITY,C5LINEARITY3X5,C5CGT,C5SCAQMD218LINEARITY,C5PADEPLINEARITY,C5PADEPOPACITY,C5PS1OPACITY,C5PROCEDURE3OPACITY,C5ALBERTACGA,,C5PROCEDURE6CGAHCLEXTRACTIVE,C5PS9PAT"

    ''' <summary>
    ''' Daily codes follow the same C5 prefix pattern as test codes, and they are compared against
    ''' the same TestType field.
    ''' </summary>
    Public Const cstrQADailyTestType_CalCheck As String = "C5CAL"
    Public Const cstrQADailyTestType_PMCalCheck As String = "C5PMCAL"
    Public Const cstrQADailyTestType_InterferenceCheck As String = "C5INTFCHK"
    Public Const cstrQADailyTestType_BeamIntensityCheck As String = "C5BEAMINTENSITYCHK"
    Public Const cstrQADailyTestType_SimpleCheck As String = "C5SIMPLECHK"
    Public Const cstrQADailyTestType_RecordValue As String = "C5RECORDVALUE"

    ''' <summary>
    ''' Daily QA codes are kept apart from the test codes above and are not in the test lists.
    ''' </summary>
    Public Const cstrQADailyTestTypeList_AllCals As String = "C5CAL,C5PMCAL"
    ''' <summary>
    ''' AllCals is the leading part of this list, with C5CAL and C5PMCAL in the same order.
    ''' </summary>
    Public Const cstrQADailyTestTypeList_AllDailyQA As String = "C5CAL,C5PMCAL,C5INTFCHK,C5BEAMINTENSITYCHK,C5SIMPLECHK,C5RECORDVALUE"

#End Region

#Region " QA -- Analyzer Scale "

    ''' <summary>
    ''' These values go into the SpanScale field.
    ''' </summary>
    Public Const cstrAnalyzerScale_SingleScale As String = "SINGLE"
    Public Const cstrAnalyzerScale_Low As String = "LOW"
    Public Const cstrAnalyzerScale_Mid As String = "MID"
    Public Const cstrAnalyzerScale_High As String = "HIGH"

    ''' <summary>
    ''' Empty string stands for no scale; the same pattern is used for gas levels and regs below.
    ''' </summary>
    Public Const cstrAnalyzerScale_None As String = ""

#End Region

#Region " QA -- Calibration Gas Levels "

    ''' <summary>
    ''' Calibration and linearity levels share the strings ZERO, MID and HIGH, so a stored value
    ''' compares equal under either set.
    ''' </summary>
    Public Const cstrCalGasLevel_Zero As String = "ZERO"
    Public Const cstrCalGasLevel_Mid As String = "MID"
    Public Const cstrCalGasLevel_High As String = "HIGH"

    ''' <summary>
    ''' Calibration uses three levels only; linearity adds LOW and SPAN.
    ''' </summary>
    Public Const cstrCalGasLevel_None As String = ""

#End Region

#Region " QA -- Linearity Gas Levels "

    Public Const cstrLinearityGasLevel_Zero As String = "ZERO"
    Public Const cstrLinearityGasLevel_Low As String = "LOW"
    Public Const cstrLinearityGasLevel_Mid As String = "MID"
    Public Const cstrLinearityGasLevel_High As String = "HIGH"
    Public Const cstrLinearityGasLevel_Span As String = "SPAN"

    Public Const cstrLinearityGasLevel_None As String = ""

#End Region

#Region " QA -- Regs "

    ''' <summary>
    ''' Select Case matches whole strings, so 40CFR60 does not match 40CFR60PS9 or 40CFR60PS18. Each
    ''' one is a separate code.
    ''' </summary>
    Public Const cstrQARegs_60 As String = "40CFR60"
    Public Const cstrQARegs_60PS9 As String = "40CFR60PS9"
    Public Const cstrQARegs_60PS18 As String = "40CFR60PS18"
    Public Const cstrQARegs_75 As String = "40CFR75"
    Public Const cstrQARegs_266 As String = "40CFR266"
    Public Const cstrQARegs_PADEP As String = "PADEP"
    Public Const cstrQARegs_SCAQMD218 As String = "SCAQMD218"
    ''' <summary>
    ''' This value contains spaces and slashes, so it only matches exactly after uppercasing.
    ''' </summary>
    Public Const cstrQARegs_EPS1PG7 As String = "EPS 1/PG/7"
    Public Const cstrQARegs_Local As String = "LOCAL"

    Public Const cstrQARegs_None As String = ""

    ''' <summary>
    ''' Case-insensitive: "40cfr75" returns True. Null, empty, LOCAL and any unlisted text return
    ''' False, so LOCAL is a defined code that is still not recognized.
    ''' </summary>
    Public Function IsQARegsRecognized(ByVal strRegs As String) As Boolean
        ' This check comes first because calling ToUpper on Nothing would throw a
        ' NullReferenceException.
        If String.IsNullOrEmpty(strRegs) Then
            Return False
        End If
        ' Only case is normalized; spaces are not trimmed. For example, "eps 1/pg/7" becomes EPS
        ' 1/PG/7 and matches, while " 40CFR75" keeps its leading space and falls through to False.
        Select Case strRegs.ToUpper
            Case cstrQARegs_60, cstrQARegs_60PS18, cstrQARegs_60PS9, cstrQARegs_75, cstrQARegs_266,
                 cstrQARegs_PADEP, cstrQARegs_SCAQMD218, cstrQARegs_EPS1PG7
                Return True
        End Select
        ' Reached for LOCAL, for text made only of spaces, and for any unlisted code.
        Return False
    End Function

#End Region

#Region " QA -- Cals Result "

    ''' <summary>
    ''' Values written to the Result field for calibrations.
    ''' </summary>
    Public Const cstrCalResult_Ok As String = "OK"
    ''' <summary>
    ''' Only these two calibration results are defined, so any other text in Result equals neither
    ''' of them.
    ''' </summary>
    Public Const cstrCalResult_Fail As String = "FAIL"

#End Region

End Module
