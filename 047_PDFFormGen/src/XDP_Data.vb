#Region " Imports "

Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge

#End Region

Public Class XDP_Data

#Region " Private Data "

    'Collections that summarize source data
    Private mDTDataDictionary As DataDictionary             'only 1 data dictionary should be used since only one data summary value is needed for each PID
    Private mEXDataDictionary As DataDictionary 

    'Collections that store calculation data
    Private mCalcDictionary As SummaryItemDictionary        'holds calculated Summary Items only
    Private mConfig As XDP_Config

    'Start and end date
    Private mdtmStart As Date
    Private mdtmEnd As Date

    'Allows user to optionally exclude excludables during summary periods
    'NOTE: This only applies to periods that were summarized and will not affect exceedance base count
    Private mblnExcExcludables As Boolean

    'CAB
    Private mDI As Lantarel.Common.CedarAxBridge.DIWrapper
    Private mDAHSID As Integer

#End Region

    ''' <summary>
    ''' Returns False when the DI wrapper fails its setup check. mDI is still assigned in that case,
    ''' so Teardown should still be called. The collections are created fresh, so calling this again
    ''' discards earlier data.
    ''' </summary>
    Public Function Setup(ByVal dtmStart As Date, ByVal dtmEnd As Date, ByVal Config As XDP_Config, ByVal excExcludables As Boolean, ByVal dahsID As Integer) As Boolean

        'Store config
        mConfig = Config

        'Create collections
        mDTDataDictionary = New DataDictionary
        mEXDataDictionary = New DataDictionary
        mCalcDictionary = New SummaryItemDictionary

        'Store start and end date
        mdtmStart = dtmStart
        mdtmEnd = dtmEnd

        'Store exceedances and downtimes type
        mblnExcExcludables = excExcludables

        'Store dahs ID
        mDAHSID = dahsID

        'Instantiate CAB DI
        If Not mDI Is Nothing Then
            mDI.Dispose()
        End If
        mDI = New Lantarel.Common.CedarAxBridge.DIWrapper(mDAHSID, My.Application.Info.ProductName, Lantarel.Common.CedarAxBridge.COMWrapperVersion.RG3)

        If mDI.SetupIsOK = False Then
            Return False
        End If

        'Return success
        Return True

    End Function

    ''' <summary>
    ''' Disposes the DI wrapper. Operating time and PID lookups use mDI, so all Retrieve calls must
    ''' happen before this.
    ''' </summary>
    Public Sub Teardown()
        mDTDataDictionary = Nothing
        If Not mDI Is Nothing Then
            mDI.Dispose()
            mDI = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Order matters. All fields are registered first, then each PID is summarized once, and
    ''' calculations run last because they read the summarized values through RetrieveDataDouble.
    ''' Always returns True; individual failures are only logged.
    ''' </summary>
    Public Function Load() As Boolean

        'This function will load all data from various sources and store within this class

        Dim x As Integer
        Dim cf As New XDP_ConfigField

        'Iterate thru config fields
        For x = 0 To mConfig.ConfigFields.GetUpperBound(0)

            Select Case mConfig.ConfigFields(x).SourceType

                Case XDP_ConfigField.Source_Type.STCalculation
                    Select Case mConfig.ConfigFields(x).Source
                        Case XDP_ConfigField.Source_Code.SCDowntime
                            ' Several fields with the same PID share one SummaryData object.
                            LoadDowntimeSummaries(mConfig.ConfigFields(x))
                        Case XDP_ConfigField.Source_Code.SCDowntimeOther
                        Case XDP_ConfigField.Source_Code.SCExceedence
                            LoadExceedenceSummaries(mConfig.ConfigFields(x))
                        Case XDP_ConfigField.Source_Code.SCExceedenceOther
                        Case XDP_ConfigField.Source_Code.SCTagSum, XDP_ConfigField.Source_Code.SCTagMultiply, XDP_ConfigField.Source_Code.SCTagDivide, XDP_ConfigField.Source_Code.SCTagSubtract
                            LoadCalculations(mConfig.ConfigFields(x))
                        Case XDP_ConfigField.Source_Code.SCOperatingTime
                        Case XDP_ConfigField.Source_Code.SCVariable, XDP_ConfigField.Source_Code.SCPID
                            'These sources do not require loading...
                        Case Else
                            'do nothing
                    End Select

                Case XDP_ConfigField.Source_Type.STPID
                    'nothing to load here

                Case XDP_ConfigField.Source_Type.STVariable
                    'nothing to load here

                Case Else
                    ' An unknown source type is logged and the remaining fields still load.
                    CR_Main.WriteProblemMsg(String.Format("CR-0009: Unknown source type. (Tagname={0})", Me.mConfig.ConfigFields(x).TagName))
            End Select
        Next

        'Summarize data coming from PIs
        If mDTDataDictionary.Count > 0 Then
            CR_Main.WriteConsoleMsg("Summarizing monitor downtime...")
            SummarizeDowntime()
        End If

        If mEXDataDictionary.Count > 0 Then
            CR_Main.WriteConsoleMsg("Summarizing exceedences...")
            SummarizeExceedences()
        End If

        CR_Main.WriteConsoleMsg("Calculating...")
        ' This must stay after both summaries. Calculations that reference downtime or exceedance
        ' tags would otherwise read 0.
        PerformCalculations()

        'Return success
        Return True

    End Function

    ''' <summary>
    ''' Every path that finds nothing, or fails, ends with ConfigField.DefaultValue. Downtime and
    ''' exceedance values are found by PID first, then by tagname within that PID.
    ''' </summary>
    Public Function RetrieveDataString(ByVal ConfigField As XDP_ConfigField) As String

        'NOTE: By using only one key value on the summary Items Dictionaries, we can no longer map totals per PID to the config fields.  Instead we must rely on a unique Tagname.
        'From a design persepctive, each PID should only exist once.  To aling with this philosophy, PIDs incountered more than once would no longer be mapped separatly, and instead now Tagnames
        'must be unique in the database.

        Dim intPID As Integer
        Dim dblVal As Double
        Dim strValue As String
        Dim strParts() As String

        Select Case ConfigField.Source

            Case XDP_ConfigField.Source_Code.SCDowntime
                'return config mapped data (Downtime)

                'parse source args
                strParts = Split(ConfigField.SourceArgs, ";")

                'make sure we have our parameters
                If strParts.GetUpperBound(0) < 1 Then
                    Return ConfigField.DefaultValue
                End If

                'store args
                intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

                'make sure Datadictionary.Contains(PID.ToString)
                If mDTDataDictionary.Contains(intPID.ToString) Then

                    'Now search summaryitemdictionary for SummaryItems.contains(strSearchString)
                    If mDTDataDictionary(intPID.ToString).SummaryItems.Contains(ConfigField.TagName) Then
                        Return mDTDataDictionary(intPID.ToString).Item(ConfigField.TagName).HourMinutes
                    End If

                End If

                'If we get this far, then the data was not found... return default value (yellow)
                CR_Main.WriteProblemMsg(String.Format("CR-0010: Data did not load for PID [{0}].", PIDFunctions.PIDToStr(intPID)))
                Return ConfigField.DefaultValue

            Case XDP_ConfigField.Source_Code.SCDowntimeOther
                'return config &  mapped data (Downtime)

                'parse source args
                strParts = Split(ConfigField.SourceArgs, ";")

                'make sure we have our parameters
                If strParts.GetUpperBound(0) < 1 Then
                    Return ConfigField.DefaultValue
                End If

                'store args
                intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

                'Return raw string
                If mDTDataDictionary.Contains(intPID.ToString) Then
                    ' This returns a value of the per-PID summary object, not of a per-tag item.
                    Return mDTDataDictionary(intPID.ToString).StringUnknown
                End If

                'If we get this far, then the data was not found... return default value (yellow)
                CR_Main.WriteProblemMsg(String.Format("CR-0011: Data did not load for PID [{0}].", PIDFunctions.PIDToStr(intPID)))
                Return ConfigField.DefaultValue

            Case XDP_ConfigField.Source_Code.SCExceedence

                'parse source args
                strParts = Split(ConfigField.SourceArgs, ";")

                'make sure we have our parameters
                If strParts.GetUpperBound(0) < 1 Then
                    Return ConfigField.DefaultValue
                End If

                'store args
                intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

                'make sure Datadictionary.Contains(PID.ToString)
                If mEXDataDictionary.Contains(intPID.ToString) Then

                    'Now search summaryitemdictionary for SummaryItems.contains(strSearchString)
                    If mEXDataDictionary(intPID.ToString).SummaryItems.Contains(ConfigField.TagName) Then
                        Return mEXDataDictionary(intPID.ToString).Item(ConfigField.TagName).HourMinutes
                    End If

                End If

                'If we get this far, then the data was not found... return default value (yellow)
                CR_Main.WriteProblemMsg(String.Format("CR-0012: Data did not load for PID [{0}].", PIDFunctions.PIDToStr(intPID)))
                Return ConfigField.DefaultValue

            Case XDP_ConfigField.Source_Code.SCExceedenceOther

                'parse source args
                strParts = Split(ConfigField.SourceArgs, ";")

                'make sure we have our parameters
                If strParts.GetUpperBound(0) < 1 Then
                    Return ConfigField.DefaultValue
                End If

                'store args
                intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

                'make sure Datadictionary.Contains(PID.ToString)
                If mEXDataDictionary.Contains(intPID.ToString) Then
                    Return mEXDataDictionary(intPID.ToString).StringUnknown
                End If

                'If we get this far, then the data was not found... return default value (yellow)
                CR_Main.WriteProblemMsg(String.Format("CR-0013: Data did not load for PID [{0}].", PIDFunctions.PIDToStr(intPID)))
                Return ConfigField.DefaultValue

            Case XDP_ConfigField.Source_Code.SCOperatingTime
                'Operating time == Total Hours of operating time

                Try
                    strParts = Split(ConfigField.SourceArgs, ";")
                    ' This needs exactly two ";" parts and returns an empty string otherwise.
                    ' RetrieveDataDouble accepts two or more.
                    If strParts.GetUpperBound(0) <> 1 Then
                        Return ""
                    End If

                    ' The call result is divided by 60 and rounded to a whole number. For example,
                    ' 135 gives 2.25, shown as "2".
                    Return (mDI.Param_CallSpecialFunction_CalcOpTime(PIDFunctions.StrToPID(strParts(SrcArg_PID), False), mdtmStart, mdtmEnd) / 60).ToString("0")

                Catch ex As Exception

                    ' The exception is logged and execution falls through to the default value at
                    ' the end.
                    CR_Main.WriteProblemMsg("CR-0014", ex)

                End Try

            Case XDP_ConfigField.Source_Code.SCTagSum, XDP_ConfigField.Source_Code.SCTagMultiply, XDP_ConfigField.Source_Code.SCTagDivide, XDP_ConfigField.Source_Code.SCTagSubtract
                'return calculation results

                'make sure calcDictionary contains search key
                If mCalcDictionary.Contains(ConfigField.TagName) Then
                    dblVal = mCalcDictionary(ConfigField.TagName).Value
                    ' The stored double is formatted with the field's own format string.
                    Return dblVal.ToString(ConfigField.Format)
                Else
                    '...default value will be returned below
                End If

            Case XDP_ConfigField.Source_Code.SCPID

                Try

                    'parse source args
                    strParts = Split(ConfigField.SourceArgs, ";")

                    'make sure we have enough params
                    If strParts.Length <> 1 Then
                        Return ConfigField.DefaultValue
                    End If

                    'get PID
                    If IsNumeric(strParts(SrcArg_PID)) Then
                        ' A plain number is taken as the PID directly. Any other text must pass
                        ' IsPID.
                        intPID = CInt(strParts(SrcArg_PID))
                    ElseIf PIDFunctions.IsPID(strParts(SrcArg_PID), True) Then
                        intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), False)
                    Else
                        Return ConfigField.DefaultValue
                    End If

                    'set DPA
                    Dim dpa As New Lantarel.Common.CedarAxBridge.DPAFromPID(Of String)(intPID, mdtmStart, "")

                    'get cycle data
                    dpa = mDI.Param_GetDPA_String(intPID, mdtmStart, dpa.Key)

                    'return first value
                    strValue = dpa.GetValue(0)

                    'check for datetime format
                    If UCase(ConfigField.Format) = "D" Then
                        Return CDate(strValue).ToString(ConfigField.Format)
                    Else
                        Return dpa.GetValue(0)
                    End If


                Catch ex As Exception

                    CR_Main.WriteProblemMsg("CR-0015", ex)

                End Try

            Case XDP_ConfigField.Source_Code.SCVariable
                'data coming from variable name

                'Possible values include{Date_START} and {Date_END}

                'parse
                Dim varParts As String = UCase(ConfigField.SourceArgs.Trim)
                Dim varOpenFence As String = "{"
                Dim varCloseFence As String = "}"
                Dim varStartPos As Integer = 0
                Dim varEndPos As Integer = -1
                Dim strVariableName As String = (StringRoutines.ExtractEnclosedString(varParts, varOpenFence, varCloseFence, varStartPos, varEndPos, True))

                'store results based on variable name
                Select Case strVariableName
                    Case "DATE_START"
                        ' Uses the short date pattern of the current culture.
                        Return Format(mdtmStart, "d")

                    Case "DATE_END"
                        Return Format(mdtmEnd, "d")

                    Case Else
                        'return default value below
                End Select

            Case Else
                'we'll return default value

        End Select

        'if we get this far something may not have been configured correctly.  Return the default value (yellow highlight)
        Return ConfigField.DefaultValue


    End Function

    ''' <summary>
    ''' Missing or unconfigured data returns 0 here, not DefaultValue. Calculations therefore treat
    ''' missing inputs as zero.
    ''' </summary>
    Public Function RetrieveDataDouble(ByVal ConfigField As XDP_ConfigField) As Double

        Dim intPID As Integer
        Dim dblVal As Double
        Dim strParts() As String

        'Retrieve requested data and place in 'Typed" string (most config fields will require this type
        Select Case ConfigField.Source

            Case XDP_ConfigField.Source_Code.SCDowntime
                'return config mapped data

                'parse source args
                strParts = Split(ConfigField.SourceArgs, ";")

                'make sure we have our parameters
                If strParts.GetUpperBound(0) < 1 Then
                    Return 0
                End If

                'store args
                intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

                'make sure Datadictionary.Contains(PID.ToString)
                If mDTDataDictionary.Contains(intPID.ToString) Then

                    'Now search summaryitemdictionary for SummaryItems.contains(strSearchString)
                    If mDTDataDictionary(intPID.ToString).SummaryItems.Contains(ConfigField.TagName) Then
                        ' This returns the raw accumulated value, not the HourMinutes text.
                        Return mDTDataDictionary(intPID.ToString).Item(ConfigField.TagName).Value
                    End If

                End If

                'If we get this far, then the data was not found... return default value (yellow)
                CR_Main.WriteProblemMsg(String.Format("CR-0016: Data did not load for PID [{0}].", PIDFunctions.PIDToStr(intPID)))
                Return 0

            Case XDP_ConfigField.Source_Code.SCDowntimeOther
                'return config mapped data

                'parse source args
                strParts = Split(ConfigField.SourceArgs, ";")

                'make sure we have our parameters
                If strParts.GetUpperBound(0) < 1 Then
                    Return 0
                End If

                'store args
                intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

                'make sure Datadictionary.Contains(PID.ToString)
                If mDTDataDictionary.Contains(intPID.ToString) Then
                    Return mDTDataDictionary(intPID.ToString).DoubleUnknown
                End If

                'If we get this far, then the data was not found... return default value (yellow)
                CR_Main.WriteProblemMsg(String.Format("CR-0017: Data did not load for PID [{0}].", PIDFunctions.PIDToStr(intPID)))
                Return 0

            Case XDP_ConfigField.Source_Code.SCTagSum, XDP_ConfigField.Source_Code.SCTagMultiply, XDP_ConfigField.Source_Code.SCTagDivide, XDP_ConfigField.Source_Code.SCTagSubtract
                'return calculation results

                'make sure calcDictionary contains search key
                If mCalcDictionary.Contains(ConfigField.TagName) Then
                    Return mCalcDictionary(ConfigField.TagName).Value
                Else
                    Return 0
                End If

            Case XDP_ConfigField.Source_Code.SCExceedence
                'return config mapped data

                'parse source args
                strParts = Split(ConfigField.SourceArgs, ";")

                'make sure we have our parameters
                If strParts.GetUpperBound(0) < 1 Then
                    Return 0
                End If

                'store args
                intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

                'make sure Datadictionary.Contains(PID.ToString)
                If mEXDataDictionary.Contains(intPID.ToString) Then

                    'Now search summaryitemdictionary for SummaryItems.contains(strSearchString)
                    If mEXDataDictionary(intPID.ToString).SummaryItems.Contains(ConfigField.TagName) Then
                        Return mEXDataDictionary(intPID.ToString).Item(ConfigField.TagName).Value
                    End If

                End If

                'If we get this far, then the data was not found... return default value (yellow)
                CR_Main.WriteProblemMsg(String.Format("CR-0018: Data did not load for PID [{0}].", PIDFunctions.PIDToStr(intPID)))
                Return 0

            Case XDP_ConfigField.Source_Code.SCExceedenceOther

                'parse source args
                strParts = Split(ConfigField.SourceArgs, ";")

                'make sure we have our parameters
                If strParts.GetUpperBound(0) < 1 Then
                    Return 0
                End If

                'store args
                intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

                'make sure Datadictionary.Contains(PID.ToString)
                If mEXDataDictionary.Contains(intPID.ToString) Then
                    Return mEXDataDictionary(intPID.ToString).DoubleUnknown
                End If

                'If we get this far, then the data was not found... return default value (yellow)
                CR_Main.WriteProblemMsg(String.Format("CR-0019: Data did not load for PID [{0}].", PIDFunctions.PIDToStr(intPID)))
                Return 0

            Case XDP_ConfigField.Source_Code.SCOperatingTime
                'Operating time == Total Hours of operating time

                'parse source args
                strParts = Split(ConfigField.SourceArgs, ";")

                'make sure we have our parameters
                If strParts.GetUpperBound(0) < 1 Then
                    Return 0
                End If

                'store args
                intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

                'calculate...this returns total minutes
                dblVal = mDI.Param_CallSpecialFunction_CalcOpTime(intPID, mdtmStart, mdtmEnd)

                'convert to total hours
                Return dblVal / 60

            Case XDP_ConfigField.Source_Code.SCPID
                'return PID value as a double

                'parse source args
                strParts = Split(ConfigField.SourceArgs, ";")

                'make sure we have enough parameters
                If strParts.GetUpperBound(0) <> 0 Then
                    Return 0
                End If

                'get PID
                intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

                'set DPA
                Dim dpa As New Lantarel.Common.CedarAxBridge.DPAFromPID(Of String)(intPID, mdtmStart, "")

                'get cycle data
                dpa = mDI.Param_GetDPA_String(intPID, mdtmStart, dpa.Key)

                ' A non-numeric first value gives 0 rather than an error.
                If IsNumeric(dpa.GetValue(0)) Then
                    Return CDbl(dpa.GetValue(0))
                Else
                    Return 0
                End If

            Case Else

                ' Variables and unknown sources have no numeric value and give 0.
                Return 0

        End Select

    End Function

    ''' <summary>
    ''' Keeps one SummaryData per PID, so data for that PID is loaded once however many tags use it.
    ''' The discrete-state option is chosen when the PID is first seen. Errors are logged and the
    ''' field is skipped.
    ''' </summary>
    Private Sub LoadDowntimeSummaries(ByVal ConfigField As XDP_ConfigField)

        Dim strParts() As String
        Dim intPID As Integer

        Try

            'parse source args
            strParts = Split(ConfigField.SourceArgs, ";")

            'make sure we have our parameters
            If strParts.GetUpperBound(0) < 1 Then
                CR_Main.WriteProblemMsg(String.Format("CR-0020: Invalid source arguments. (TagName={0})", ConfigField.TagName))
                Return
            End If

            'store args
            intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

            ' A PID already seen gets another item, and the existing summary object is reused.
            If mDTDataDictionary.Contains(intPID.ToString) Then
                'add new calculation
                mDTDataDictionary(intPID.ToString).AddSummaryItem(ConfigField)

            Else
                'create new summary object for the data source

                If mblnExcExcludables = False Then
                    'Initialize a SummaryData object that StrictlyProhibits Unknown, Bad, NotPresent and NotFound return values
                    Dim dtd As New SummaryData(intPID, RG2OccRptDataWrapper.DiscreteOptionsEnum.dtXNot_Performing_Scheduled_Service_Diagnostic_Audit_Calibration_Calibration_Before_Calibration_Zer, Me.mDAHSID)
                    dtd.AddSummaryItem(ConfigField)
                    mDTDataDictionary.Add(intPID.ToString, dtd)

                Else
                    'Initialize a SummaryData object that does not care about states
                    Dim dtd As New SummaryData(intPID, RG2OccRptDataWrapper.DiscreteOptionsEnum.dtAllDiscreteStates_Before_Calibration_Zer, Me.mDAHSID)
                    dtd.AddSummaryItem(ConfigField)
                    mDTDataDictionary.Add(intPID.ToString, dtd)

                End If

            End If

        Catch ex As Exception

            CR_Main.WriteProblemMsg("CR-0021", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Same per-PID rule as downtime, but kept in a separate dictionary with its own discrete-state
    ''' options. The same PID can appear in both.
    ''' </summary>
    Private Sub LoadExceedenceSummaries(ByVal ConfigField As XDP_ConfigField)

        Dim strParts() As String
        Dim intPID As Integer

        Try

            'parse source args
            strParts = Split(ConfigField.SourceArgs, ";")

            'make sure we have our parameters
            If strParts.GetUpperBound(0) < 1 Then
                CR_Main.WriteProblemMsg(String.Format("CR-0022: Invalid source arguments. (TagName={0})", ConfigField.TagName))
                Return
            End If

            'store args
            intPID = PIDFunctions.StrToPID(strParts(SrcArg_PID), True)

            If mEXDataDictionary.Contains(intPID.ToString) Then

                'add new calculation
                mEXDataDictionary(intPID.ToString).AddSummaryItem(ConfigField)

            Else

                'create new summary object for the data source
                If mblnExcExcludables = False Then
                    'Initialize a SummaryData object for EXCEEDANCES that StrictlyProhibits Unknown, Bad, NotPresent and NotFound return values
                    Dim exd As New SummaryData(intPID, RG2OccRptDataWrapper.DiscreteOptionsEnum.dtXNot_Performing_Scheduled_Service_Diagnostic_Audit_Calibration_Calibration, Me.mDAHSID)
                    exd.AddSummaryItem(ConfigField)
                    mEXDataDictionary.Add(intPID.ToString, exd)

                Else
                    'Initialize a SummaryData object for EXCEEDANCES that does not care about states
                    Dim exd As New SummaryData(intPID, RG2OccRptDataWrapper.DiscreteOptionsEnum.dtAllDiscreteStates, Me.mDAHSID)
                    exd.AddSummaryItem(ConfigField)
                    mEXDataDictionary.Add(intPID.ToString, exd)

                End If
            End If

        Catch ex As Exception

            CR_Main.WriteProblemMsg("CR-0023", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Calculations are keyed by tagname. A second field with a tagname already present is ignored,
    ''' and the first one wins.
    ''' </summary>
    Private Sub LoadCalculations(ByVal ConfigField As XDP_ConfigField)

        'define a calculation as a summary item
        Dim itm As New SummaryItem(ConfigField)

        'add the summary item to the calcdictionary if it doesnt already exist
        If mCalcDictionary.Contains(ConfigField.TagName) = False Then
            mCalcDictionary.Add(ConfigField.TagName, itm)
        End If

    End Sub

    ''' <summary>
    ''' Calculations run in sorted order of "firstarg_tagname" strings. A calculation that reads
    ''' another calculation only sees that result if the other sorts earlier; otherwise it still
    ''' reads 0. The sort is ordinal text, so a first arg of "10" runs before "2", while "02" runs
    ''' before "10".
    ''' </summary>
    Private Sub PerformCalculations()

        'Sort config fields by tagname and create array of pointers a long data summation variable
        Dim sortTextList As New ArrayList
        Dim keys As New ArrayList

#Region " REVISED CODE "

        'REVISED CODE

        Dim item As New SummaryItem

        For Each item In mCalcDictionary.Values

            'save the configfields being used for this calculation
            Dim strParts() As String = Split(item.ConfigField.SourceArgs, ";")

            'store calculation target names and Key values in arraylist
            sortTextList.Add(strParts(0) & "_" & item.Key)
            keys.Add(item.Key)
        Next

        'sort calculation sequence order
        Dim sortText() As Object = sortTextList.ToArray
        Dim sortedKeys() As Object = keys.ToArray
        Array.Sort(sortText, sortedKeys)

#End Region


        'create enumerator
        Dim keyEnumerator As System.Collections.IEnumerator = sortedKeys.GetEnumerator

        'iterate thru each calculation
        While (keyEnumerator.MoveNext())

            'save pointer to calculation configfield using the stored key
            Dim calcConfigfield As XDP_ConfigField = mCalcDictionary.Item(keyEnumerator.Current.ToString).ConfigField

            Try

            'save the configfields being used for this calculation
            Dim strParts() As String = Split(calcConfigfield.SourceArgs, ";")

            'save the data and calculation type [ifs]
            Dim parms() As String = Split(StringRoutines.ExtractEnclosedString(strParts(1), Chr(34), Chr(34), 0, True), "|")

            Dim cfA As XDP_ConfigField      'current config field
            Dim cfB As XDP_ConfigField      'last config field
            Dim dblSum As Double = 0        'summation variable

            Select Case calcConfigfield.Source

                ' Numeric terms are added as literals, and tagnames are resolved and added. An
                ' unknown tagname adds nothing, so "B|X|5" with B=3 and no field X gives 8.
                Case XDP_ConfigField.Source_Code.SCTagSum

                    For x As Integer = 0 To parms.GetUpperBound(0)

                        If IsNumeric(parms(x)) = True Then
                            dblSum += CDbl(parms(x))
                        Else

                            'parse out tagname pointer of interest
                            cfA = Me.mConfig.GetConfigFieldByTagname(parms(x).Trim)

                            'add to sum
                            If cfA IsNot Nothing Then dblSum += RetrieveDataDouble(cfA)
                        End If

                    Next

                ' Only the first two terms are used. The first must be a tagname; the second may
                ' be a tagname or a number. If a needed field is not found, the result stays 0.
                Case XDP_ConfigField.Source_Code.SCTagSubtract

                    'place configfield in A
                    cfA = Me.mConfig.GetConfigFieldByTagname(parms(0).Trim)

                    'check return value if 1 or 2
                    If IsNumeric(parms(1)) = True Then
                        If cfA IsNot Nothing Then dblSum = RetrieveDataDouble(cfA) - CDbl(parms(1))
                    Else

                        cfB = Me.mConfig.GetConfigFieldByTagname(parms(1).Trim)

                        'add to sum
                        If (cfA IsNot Nothing) And (cfB IsNot Nothing) Then dblSum = RetrieveDataDouble(cfA) - RetrieveDataDouble(cfB)
                    End If

                Case XDP_ConfigField.Source_Code.SCTagMultiply

                    'place configfield in A
                    cfA = Me.mConfig.GetConfigFieldByTagname(parms(0).Trim)

                    'check return value if 1 or 2
                    If IsNumeric(parms(1)) = True Then
                        If cfA IsNot Nothing Then dblSum = RetrieveDataDouble(cfA) * CDbl(parms(1))
                    Else

                        cfB = Me.mConfig.GetConfigFieldByTagname(parms(1).Trim)

                        'add to sum
                        If (cfA IsNot Nothing) And (cfB IsNot Nothing) Then dblSum = RetrieveDataDouble(cfA) * RetrieveDataDouble(cfB)
                    End If


                Case XDP_ConfigField.Source_Code.SCTagDivide

                    'place configfield in A
                    cfA = Me.mConfig.GetConfigFieldByTagname(parms(0).Trim)

                    'check return value if 1 or 2
                    If IsNumeric(parms(1)) = True Then
                        ' A literal divisor of 0 leaves the result at 0 instead of producing
                        ' infinity.
                        If (cfA IsNot Nothing) And (CDbl(parms(1)) <> 0) Then dblSum = RetrieveDataDouble(cfA) / CDbl(parms(1))
                    Else

                        cfB = Me.mConfig.GetConfigFieldByTagname(parms(1).Trim)

                        'add to sum
                        If (cfA IsNot Nothing) And (cfB IsNot Nothing) Then
                            ' A referenced divisor that reads 0 also leaves the result at 0.
                            If RetrieveDataDouble(cfB) <> 0 Then dblSum = RetrieveDataDouble(cfA) / RetrieveDataDouble(cfB)
                        End If
                    End If

            End Select

            'store the result in the calculation summary item
            Me.mCalcDictionary.Item(calcConfigfield.TagName).Value = dblSum

            Catch ex As Exception
                CR_Main.WriteProblemMsg(String.Format("Calculation failed. (TagName={0}) {1}", calcConfigfield.TagName, ex.Message))
            End Try

        End While

    End Sub

#Region " Summarize Data "

    ''' <summary>
    ''' Each PID loads data for the whole period once, filling all of its items.
    ''' </summary>
    Private Sub SummarizeDowntime()

        Dim dtd As New SummaryData

        For Each dtd In mDTDataDictionary.Values
            dtd.LoadData(mdtmStart, mdtmEnd)
        Next

    End Sub

    Private Sub SummarizeExceedences()

        Dim exd As New SummaryData

        For Each exd In mEXDataDictionary.Values
            exd.LoadData(mdtmStart, mdtmEnd)
        Next

    End Sub

#End Region


#Region " Properties "

    Public ReadOnly Property Start_Date() As Date
        Get
            Return mdtmStart
        End Get
    End Property

    Public ReadOnly Property End_Date() As Date
        Get
            Return mdtmEnd
        End Get
    End Property

    Public ReadOnly Property RptInterval() As Long
        Get
            ' DateDiff counts hour boundaries crossed, not elapsed time. 00:59 to 01:00 gives 1,
            ' and a full day gives 24.
            Return DateDiff(DateInterval.Hour, mdtmStart, mdtmEnd)
        End Get
    End Property

#End Region

End Class
