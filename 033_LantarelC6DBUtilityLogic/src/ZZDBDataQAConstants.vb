''' <summary>
''' Declares the constants for daily QA and QA test records: stored procedure names, column names
''' and lengths, the XML node names stored in each record's XValue column, test type codes, and the
''' string values for analyzer scales, gas levels, regulations and results. The only code is
''' IsQARegsRecognized, which checks a string against the regulation constants. Several lists are
''' joined at compile time from test type constants with commas, so a new test type appears in a
''' list only when its constant is added to that list's expression. Many node names in the cal,
''' linearity and injection groups share the same text.
''' </summary>
Module ZZDBDataQAConstants

#Region "DB Constants: Stored Procedures"

    ' DB Stored Procedures
    Public Const cstrDBStoredProc_GetQADaily As String = "csp_GetQADaily2"
    ''' <summary>
    ''' The TagLists variants, here and below, are separate procedures from the plain reads, named
    ''' with an underscore before TagLists.
    ''' </summary>
    Public Const cstrDBStoredProc_GetQADailyByTagLists As String = "csp_GetQADaily_TagLists"
    Public Const cstrDBStoredProc_GetQADaily1Guid As String = "csp_GetQADaily1Guid"
    Public Const cstrDBStoredProc_GetQADailyCount As String = "csp_GetQADailyCount"
    Public Const cstrDBStoredProc_GetQADailyLatest As String = "csp_GetQADailyLatest"
    Public Const cstrDBStoredProc_GetQADailyEarliest As String = "csp_GetQADailyEarliest"
    Public Const cstrDBStoredProc_GetQADailyCombinedTop As String = "csp_GetQADailyCombinedTop"
    Public Const cstrDBStoredProc_GetQADailyCombinedByTagList As String = "csp_GetQADailyCombined_TagLists"
    Public Const cstrDBStoredProc_GetQATests As String = "csp_GetQATests"
    Public Const cstrDBStoredProc_GetQATestsAsXml As String = "csp_GetQATestsAsXml"
    Public Const cstrDBStoredProc_GetQATestsByTagLists As String = "csp_GetQATests_TagLists"
    Public Const cstrDBStoredProc_GetQATests1Guid As String = "csp_GetQATests1Guid"
    Public Const cstrDBStoredProc_GetQATestsLatest As String = "csp_GetQATestsLatest"
    Public Const cstrDBStoredProc_GetQATestsEarliest As String = "csp_GetQATestsEarliest"

    ''' <summary>
    ''' Update and delete procedures are singular, QADaily for daily records and QATest for test
    ''' records.
    ''' </summary>
    Public Const cstrDBStoredProc_UpdateQADaily As String = "csp_UpdateQADaily"
    Public Const cstrDBStoredProc_UpdateQATest As String = "csp_UpdateQATest"
    Public Const cstrDBStoredProc_DeleteQADaily As String = "csp_DeleteQADaily"
    Public Const cstrDBStoredProc_DeleteQATest As String = "csp_DeleteQATest"
    ''' <summary>
    ''' QARecords is the root element and QARecord the element for each record in QA XML.
    ''' </summary>
    Public Const cstrDBFieldName_QADataXmlRoot As String = "QARecords"
    Public Const cstrDBFieldName_QADataXmlRecordNode As String = "QARecord"

#End Region


#Region "DB Constants (misc): Field Lengths"

    'DB field lengths
    Public Const clngDBFieldLength_QA_Parameter As Integer = 20
    ''' <summary>
    ''' The longest analyzer scale string, SINGLE, has 6 characters, within the 10 allowed here.
    ''' </summary>
    Public Const clngDBFieldLength_QA_SpanScale As Integer = 10
    ''' <summary>
    ''' The longest test type code in this module, C5PROCEDURE6CGAHCLEXTRACTIVE, has 28 characters,
    ''' within this length of 30.
    ''' </summary>
    Public Const clngDBFieldLength_QA_TestType As Integer = 30
    Public Const clngDBFieldLength_QA_Result As Integer = 30

#End Region


#Region "DB Constants: Fields, Common to both QADaily and QATests"

    ''' <summary>
    ''' These column names apply to both the daily QA and QA test tables; SiteID, RecordID and
    ''' XValue match the text of the config field constants.
    ''' </summary>
    Public Const cstrDBFieldName_QA_SiteID As String = "SiteID"
    Public Const cstrDBFieldName_QA_RecordID As String = "RecordID"
    Public Const cstrDBFieldName_QA_QAStartDate As String = "QAStartDate"
    Public Const cstrDBFieldName_QA_QAEndDate As String = "QAEndDate"
    Public Const cstrDBFieldName_QA_TagID As String = "TagID"
    Public Const cstrDBFieldName_QA_SourceTagID As String = "SourceTagID"
    Public Const cstrDBFieldName_QA_Parameter As String = "Parameter"
    Public Const cstrDBFieldName_QA_SpanScale As String = "SpanScale"
    Public Const cstrDBFieldName_QA_TestType As String = "TestType"
    Public Const cstrDBFieldName_QA_Result As String = "Result"
    Public Const cstrDBFieldName_QA_XValue As String = "XValue"

#End Region


#Region "DB Constants: Common XML Fields between Cals, Linearity, and other QA Tests"

    'Cal observations
    Public Const cstrDBXValueNodeName_QA_Cal_Element_BasisTStamp As String = "BasisTStamp"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_DASWriteTStamp As String = "DASWriteTStamp"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_WriteTriggeredBy As String = "WriteTriggeredBy"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_InjEndTime As String = "InjEndTime"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_GasLevel As String = "GasLevel"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_Manual As String = "Manual"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_RefValue As String = "RefValue"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_MeasValue As String = "MeasValue"
    ''' <summary>
    ''' OnlineStatus maps to the node name Online, not OnlineStatus.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Cal_Element_OnlineStatus As String = "Online"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_AllowableDrift As String = "AllowableDrift"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_FailOOC As String = "FailOOC"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_FailOOC5Day As String = "FailOOC5Day"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_FailExpiredCylinder As String = "FailExpiredCylinder"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_FailAbove As String = "FailAbove"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_FailBelow As String = "FailBelow"
    'Linearity observations
    Public Const cstrDBXValueNodeName_QA_Cal_Element_InstSpan As String = "InstSpan"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_CID As String = "CID"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_MID As String = "MID"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_PadepLMESE As String = "PadepLMESE"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_Regs As String = "Regs"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_CylinderGasTypeCode As String = "CylinderGasTypeCode"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_CylinderVendorID As String = "CylinderVendorID"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_CylinderID As String = "CylinderID"
    Public Const cstrDBXValueNodeName_QA_Cal_Element_CylinderExpDate As String = "CylinderExpDate"

#End Region


#Region "DB Constants: Fields in QATests only"

    ' QA Test observation XML field names
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_IsAborted As String = "IsAborted"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_IsGracePeriod As String = "IsGracePeriod"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Reasons As String = "Reasons"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_AnalyzerManufacturer As String = "AnalyzerManufacturer"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_AnalyzerModel As String = "AnalyzerModel"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_AnalyzerSerialNumber As String = "AnalyzerSerialNumber"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_InstSpan As String = "InstSpan"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Regs As String = "Regs"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_CID As String = "CID"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_BasisTStamp As String = "BasisTStamp"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_DASWriteTStamp As String = "DASWriteTStamp"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_WriteTriggeredBy As String = "WriteTriggeredBy"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_NoRefChecks As String = "NoRefChecks"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_PresurveyValue As String = "PresurveyValue"

    ''' <summary>
    ''' Injection is named as the root of the per-run nodes below; GasLevel, RefValue and MeasValue
    ''' share their text with the cal nodes.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_InjectionRoot As String = "Injection"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_RunNumber As String = "RunNumber"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_StartTime As String = "StartTime"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_EndTime As String = "EndTime"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_BasisTStamp As String = "BasisTStamp"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_GasLevel As String = "GasLevel"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_RefValue As String = "RefValue"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_Inj_MeasValue As String = "MeasValue"

    ''' <summary>
    ''' ProtocolGas is named as the root of the cylinder nodes below; unlike the cal group, its gas
    ''' type node is GasTypeCode without the Cylinder prefix.
    ''' </summary>
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtocolGasRoot As String = "ProtocolGas"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_GasLevel As String = "GasLevel"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_GasTypeCode As String = "GasTypeCode"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_CylinderVendorID As String = "CylinderVendorID"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_CylinderID As String = "CylinderID"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_CylinderExpDate As String = "CylinderExpDate"
    Public Const cstrDBXValueNodeName_QA_Linearity_Element_ProtGas_CylinderGasValue As String = "CylinderGasValue"

#End Region


#Region "Data QA Constants: QA Test Types (C5 types)"

    ''' <summary>
    ''' Each test type code is C5 followed by an upper case name.
    ''' </summary>
    Public Const cstrQATestType_CGA As String = "C5CGA"
    Public Const cstrQATestType_CGA3x3 As String = "C5CGA3X3"
    Public Const cstrQATestType_Linearity As String = "C5LINEARITY"
    Public Const cstrQATestType_Linearity3x5 As String = "C5LINEARITY3X5"
    Public Const cstrQATestType_CGT As String = "C5CGT"
    ' 2009-06-17 Add SCAQMD 218 Linearity test type
    Public Const cstrQATestType_SCAQMD218Linearity As String = "C5SCAQMD218LINEARITY"
    ' 2011-07-15 Add PA/DEP Linearity test type
    Public Const cstrQATestType_PadepLinearity As String = "C5PADEPLINEARITY"
    ' 2011-07-25 Add PA/DEP Opacity test type
    Public Const cstrQATestType_PadepOpacity As String = "C5PADEPOPACITY"
    ' 2012-03-09 Add 40CFR60 Ps1 Opacity test type
    Public Const cstrQATestType_Part60PS1Opacity As String = "C5PS1OPACITY"
    ' 2012-03-09 Add 40CFR60 Procedure 3 Opacity test type
    Public Const cstrQATestType_Part60Proc3Opacity As String = "C5PROCEDURE3OPACITY"
    ' 2014-01-27 Add Alberta CGA test type
    Public Const cstrQATestType_AlbertaCGA As String = "C5ALBERTACGA"
    ' 2015-11-05 Add Part60Ps9 test type (HCl PAT using an extractive HCl analyzer)
    Public Const cstrQATestType_Part60PS9 As String = "C5PS9PAT"
    ' 2014-06-07 Add 40CFR60 Procedure 6 QA test for HCl continuous emission monitoring system
    Public Const cstrQATestType_Part60Proc6CGAHClExtractive As String = "C5PROCEDURE6CGAHCLEXTRACTIVE"
    ''' <summary>
    ''' The list joins thirteen codes with commas and holds an empty item between C5ALBERTACGA and
    ''' C5PROCEDURE6CGAHCLEXTRACTIVE, so splitting it on commas yields fourteen entries with the
    ''' empty one at index 11; C5PS9PAT comes last, after the procedure 6 code.
    ''' </summary>
    Public Const cstrQATestTypeList_AllQA As String = cstrQATestType_CGA & "," & cstrQATestType_CGA3x3 & "," & cstrQATestType_Linearity & "," & cstrQATestType_Linearity3x5 & "," & cstrQATestType_CGT & "," & cstrQATestType_SCAQMD218Linearity & "," & cstrQATestType_PadepLinearity & "," & cstrQATestType_PadepOpacity _
        & "," & cstrQATestType_Part60PS1Opacity & "," & cstrQATestType_Part60Proc3Opacity & "," & cstrQATestType_AlbertaCGA & ",," & cstrQATestType_Part60Proc6CGAHClExtractive & "," & cstrQATestType_Part60PS9  ' extra comma is for old QAEndDate test type

    ' Redefinition of test types
    Public Const cstrQATestTypeList_AllCGALinearity As String = cstrQATestType_CGA & "," & cstrQATestType_CGA3x3 & "," & cstrQATestType_Linearity & "," & cstrQATestType_Linearity3x5 & "," & cstrQATestType_CGT & "," & cstrQATestType_SCAQMD218Linearity & "," & cstrQATestType_PadepLinearity & "," & cstrQATestType_PadepOpacity _
        & "," & cstrQATestType_Part60PS1Opacity & "," & cstrQATestType_Part60Proc3Opacity & "," & cstrQATestType_AlbertaCGA & ",," & cstrQATestType_Part60Proc6CGAHClExtractive & "," & cstrQATestType_Part60PS9  ' extra comma is for old QAEndDate test type

    ''' <summary>
    ''' Daily QA test codes share the C5 prefix with the QA test types, but no daily code equals any
    ''' QA test code.
    ''' </summary>
    Public Const cstrQADailyTestType_CalCheck As String = "C5CAL"
    Public Const cstrQADailyTestType_PMCalCheck As String = "C5PMCAL"
    Public Const cstrQADailyTestType_InterferenceCheck As String = "C5INTFCHK"
    Public Const cstrQADailyTestType_BeamIntensityCheck As String = "C5BEAMINTENSITYCHK"
    Public Const cstrQADailyTestType_SimpleCheck As String = "C5SIMPLECHK"
    Public Const cstrQADailyTestType_RecordValue As String = "C5RECORDVALUE"

    ' 2011-08-24 We now save CalElement.Manual items as a separate QATest item instead of an XValue node entry 
    '  (because of the Local QA reg type); but we still produce XValue's for extracting into the Regulation report.
    Public Const cstrQADailyTestTypeList_AllCals As String = cstrQADailyTestType_CalCheck & "," & cstrQADailyTestType_PMCalCheck
    ''' <summary>
    ''' Joins all six daily codes in declaration order, with no empty item, unlike the QA test
    ''' lists.
    ''' </summary>
    Public Const cstrQADailyTestTypeList_AllDailyQA As String = cstrQADailyTestType_CalCheck & "," & cstrQADailyTestType_PMCalCheck _
                                                           & "," & cstrQADailyTestType_InterferenceCheck & "," & cstrQADailyTestType_BeamIntensityCheck _
                                                           & "," & cstrQADailyTestType_SimpleCheck & "," & cstrQADailyTestType_RecordValue

#End Region


#Region "Data QA Constants: Enumerations"

    ''' <summary>
    ''' Scale strings are upper case; LOW, MID and HIGH equal the matching linearity gas level
    ''' strings, and MID and HIGH also equal the cal gas levels.
    ''' </summary>
    Public Const cstrAnalyzerScale_SingleScale As String = "SINGLE"
    Public Const cstrAnalyzerScale_Low As String = "LOW"
    Public Const cstrAnalyzerScale_Mid As String = "MID"
    Public Const cstrAnalyzerScale_High As String = "HIGH"
    Public Const cstrAnalyzerScale_None As String = ""

    ''' <summary>
    ''' The cal levels are a subset of the linearity levels, which add LOW and SPAN.
    ''' </summary>
    Public Const cstrCalGasLevel_Zero As String = "ZERO"
    Public Const cstrCalGasLevel_Mid As String = "MID"
    Public Const cstrCalGasLevel_High As String = "HIGH"
    Public Const cstrCalGasLevel_None As String = ""

    Public Const cstrLinearityGasLevel_Zero As String = "ZERO"
    Public Const cstrLinearityGasLevel_Low As String = "LOW"
    Public Const cstrLinearityGasLevel_Mid As String = "MID"
    Public Const cstrLinearityGasLevel_High As String = "HIGH"
    Public Const cstrLinearityGasLevel_Span As String = "SPAN"
    Public Const cstrLinearityGasLevel_None As String = ""

    ''' <summary>
    ''' Regulation codes are stored upper case so that IsQARegsRecognized can match an upper-cased
    ''' input against them.
    ''' </summary>
    Public Const cstrQARegs_60 As String = "40CFR60"
    Public Const cstrQARegs_60PS9 As String = "40CFR60PS9"
    Public Const cstrQARegs_60PS18 As String = "40CFR60PS18"
    Public Const cstrQARegs_75 As String = "40CFR75"
    Public Const cstrQARegs_266 As String = "40CFR266"
    Public Const cstrQARegs_PADEP As String = "PADEP"
    Public Const cstrQARegs_SCAQMD218 As String = "SCAQMD218"
    ''' <summary>
    ''' This code holds spaces and slashes; upper-casing leaves it unchanged, so it still matches
    ''' after IsQARegsRecognized converts the input.
    ''' </summary>
    Public Const cstrQARegs_EPS1PG7 As String = "EPS 1/PG/7" ' 2012-11-21 EPS1_PG_7 EPA Alternative specification: Monitor and Acquisition, Album 2.5
    ''' <summary>
    ''' LOCAL is declared here but not listed in IsQARegsRecognized, so that function returns False
    ''' for it.
    ''' </summary>
    Public Const cstrQARegs_Local As String = "LOCAL"
    Public Const cstrQARegs_None As String = ""

    ''' <summary>
    ''' Both result strings fit well within the 30-character Result length above.
    ''' </summary>
    Public Const cstrCalResult_Ok As String = "OK"
    Public Const cstrCalResult_Fail As String = "FAIL"

#End Region


#Region "Data QA Constants: Enum-based Functions"

    ''' <summary>
    ''' Returns True only for the eight regulation codes listed in the Case, ignoring case: 40cfr75
    ''' becomes 40CFR75 and returns True, while LOCAL, Nothing, an empty string or any other text
    ''' returns False.
    ''' </summary>
    Public Function IsQARegsRecognized(strRegs As String) As Boolean

        If Not String.IsNullOrEmpty(strRegs) Then
            ' The input is upper-cased but not trimmed, so " 40CFR60" with a leading space returns
            ' False.
            Select Case strRegs.ToUpper
                Case cstrQARegs_60, cstrQARegs_60PS18, cstrQARegs_60PS9, cstrQARegs_75, cstrQARegs_266, cstrQARegs_PADEP, cstrQARegs_SCAQMD218, cstrQARegs_EPS1PG7
                    Return True
            End Select
        End If

        Return False

    End Function

#End Region

End Module
