' Wraps one historical emissions file, either an XML emissions document or a fixed-column EDR text
' file, and turns its contents into hourly arrays, summary totals and monthly records for one
' unit, stack or pipe. The constructor runs Parse once to detect the format and read the ORIS
' code, reporting quarter and unit/stack/pipe IDs, and builds the collection key from them.
' GetHourlyData then dispatches on FileFormat. EDR files are rescanned line by line using a column
' layout chosen per parameter. XML files are read through the EmissionsData property and one of
' the Load...IntoDPA helpers. The parsed XML tree is held only through a weak reference, so it is
' reread from disk whenever the garbage collector has reclaimed it.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlEmissions

Namespace Lantarel.Breeze.OfficialData
    ''' <summary>
    ''' Ordered by Key through IComparable, so instances can be sorted, or searched with a bare key
    ''' string.
    ''' </summary>
    Public Class HistoryEmissionFile
        Implements System.IComparable

        ''' <summary>
        ''' Path given to the constructor. Parse, every later reload and every EDR rescan reopen
        ''' this file, so it has to stay readable for the object's lifetime.
        ''' </summary>
        Private mFilename As String
        ''' <summary>
        ''' Unknown until Parse recognises the file. The constructor forces it back to Unknown
        ''' whenever Parse returns False, and GetHourlyData uses it to choose between the EDR and
        ''' XML readers.
        ''' </summary>
        Private mFileFormat As HistoryFileFormatVersion
        Private mORIS As Integer
        ''' <summary>
        ''' Distinct IDs in order of first appearance. Assigned only when Parse succeeds with at
        ''' least one ID; otherwise it stays Nothing.
        ''' </summary>
        Private mUnitStackPipeIDs() As String
        Private mFirstDateInQuarter As Date
        ''' <summary>
        ''' Set True by Parse when an XML summary row for MATS_TEST_REPORTED has a positive
        ''' current-period total. It is never set for EDR files and never reset.
        ''' </summary>
        Private mIsOpQuarter As Boolean
        ''' <summary>
        ''' Built from the ORIS code, the '|'-joined IDs and the quarter start. Nothing when parsing
        ''' failed.
        ''' </summary>
        Private mKey As String

        ''' <summary>
        ''' Holds the parsed XML tree without keeping it alive. Parse leaves the tree here, and
        ''' EmissionsData rereads the file when the collector has cleared the target.
        ''' </summary>
        Private mEmissionsDataWeakRef As New WeakReference(Nothing)
        ''' <summary>
        ''' Counts calls to LoadDataFromFile, including the one made by Parse, whether or not the
        ''' read succeeds.
        ''' </summary>
        Private mLoadCount As Integer
        ''' <summary>
        ''' Counts reads of EmissionsData, whether each one was served from the weak reference or by
        ''' a reload.
        ''' </summary>
        Private mUseCount As Integer

        '------------------------------------------------------------------------
        'Constructor
        '------------------------------------------------------------------------
        Friend Sub New(ByVal emissionsFilename As String, Optional ByVal raiseErrorMsgsForInitialParseAttempt As Boolean = False)
            ' Set before Parse runs, because both readers inside Parse open mFilename.
            Me.mFilename = emissionsFilename
            ' The flag defaults to False, so an EDR file failing the XML read does not report XML
            ' errors. The EDR branch of Parse raises its own messages regardless of the flag.
            If Me.Parse(raiseErrorMsgsForInitialParseAttempt) Then
                ' Example: ORIS 1234 with IDs '1' and 'CS1' gives AssembleKey(1234, '1|CS1',
                ' quarter start). A string passed to CompareTo is compared against this key, so
                ' string lookups must use the same format.
                mKey = HistoryEmissionFileCollection.AssembleKey(mORIS, String.Join("|", mUnitStackPipeIDs), mFirstDateInQuarter)
            Else
                ' Parse can set a schema version before finding that there are no IDs, so the
                ' format is reset here. Key stays Nothing in this case.
                mFileFormat = HistoryFileFormatVersion.Unknown
            End If
        End Sub

        '------------------------------------------------------------------------
        'Property: Filename
        '   The full path to the official emissions file (.em) or EDR file (.edr).
        ' Same as used for constructor.
        '------------------------------------------------------------------------
        Public ReadOnly Property Filename() As String
            Get
                Return mFilename
            End Get
        End Property

        '------------------------------------------------------------------------
        'Property: FileFormat
        '   If the file is a valid ECMPSv10+ emissions file, FileFormat is
        '   ECMPS_Emissions_10, ECMPS_Emissions_11, ECMPS_Emissions_12....
        '   If the file is a valid EDR file, FileFormat is EDR.
        '   If the file is invalid, FileFormat is Unknown.
        '------------------------------------------------------------------------
        Public ReadOnly Property FileFormat() As HistoryFileFormatVersion
            Get
                Return mFileFormat
            End Get
        End Property

        '------------------------------------------------------------------------
        'Property: Key
        '   The key used for HistoryEmissionFileCollection files.
        '------------------------------------------------------------------------
        Friend ReadOnly Property Key() As String
            Get
                Return mKey
            End Get
        End Property

        '------------------------------------------------------------------------
        'Property: ORIS
        '   The location's ORIS code.
        '------------------------------------------------------------------------
        Public ReadOnly Property ORIS() As Integer
            Get
                Return Me.mORIS
            End Get
        End Property

        '------------------------------------------------------------------------
        'Property: UnitStackPipeID
        '   The IDs of the units, stacks, and pipes found in the file as a
        '   string array.
        '------------------------------------------------------------------------
        Public ReadOnly Property UnitStackPipeIDs() As String()
            Get
                ' Returns the internal array itself, so changing its elements also changes what
                ' ContainsUSPID sees. It is Nothing if parsing failed.
                Return Me.mUnitStackPipeIDs
            End Get
        End Property

        '------------------------------------------------------------------------
        'Property: FirstDateInQuarter
        '   The first date of the file's reporting quarter.
        '------------------------------------------------------------------------
        Public ReadOnly Property FirstDateInQuarter() As Date
            Get
                Return Me.mFirstDateInQuarter
            End Get
        End Property

        ''' <summary>
        ''' Detected by Parse from MATS test summary rows only; always False for EDR files.
        ''' </summary>
        Public ReadOnly Property IsOpQuarter() As Boolean
            Get
                Return Me.mIsOpQuarter
            End Get
        End Property

        '------------------------------------------------------------------------
        'Method: ContainsUSPID()
        '   Returns true if the emissions file contains the specified ID 
        '   (case-sensitive).
        '------------------------------------------------------------------------
        Public Function ContainsUSPID(ByVal uspID As String) As Boolean
            ' Case-sensitive because Array.IndexOf uses default string equality. Requires a
            ' successful parse: the array is Nothing otherwise, and Array.IndexOf then throws
            ' ArgumentNullException.
            Return Array.IndexOf(Me.mUnitStackPipeIDs, uspID) <> -1
        End Function

        ''' <summary>
        ''' Accepts either another file or a key string, so a sorted collection can be searched by
        ''' key without building an instance. StrComp returns -1, 0 or 1 and follows the module's
        ''' Option Compare setting.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            ' Any instance sorts after Nothing.
            If obj Is Nothing Then Return 1

            If TypeOf obj Is HistoryEmissionFile Then
                Return StrComp(Key, CType(obj, HistoryEmissionFile).Key)
            ElseIf TypeOf obj Is String Then
                Return StrComp(Key, CType(obj, String))
            Else
                Throw New ArgumentException("Object is not a HistoryXMLEmissionsFile or string [BOD-0040]")
            End If
        End Function


        ''' <summary>
        ''' Each access counts one use. If the weak reference still holds the tree, the cached tree
        ''' is returned; otherwise the file is reread with error messages on. Returns Nothing when
        ''' the reread fails, which is why every public reader checks it first.
        ''' </summary>
        Private ReadOnly Property EmissionsData() As Emissions
            Get
                Dim theData As Emissions = Nothing
                Me.mUseCount += 1
                ' CType of a cleared target gives Nothing, so a collected tree falls through to
                ' the reload.
                theData = CType(Me.mEmissionsDataWeakRef.Target, Emissions)
                If theData Is Nothing Then Me.LoadDataFromFile(theData)
                Return theData
            End Get
        End Property

        ''' <summary>
        ''' Reads and deserialises the whole file through EmissionsWrapper. On success the tree is
        ''' cached weakly and also handed back through theData; on failure theData is left as passed
        ''' in and the cache is empty. raiseErrorMsgs defaults to True, so reloads after Parse do
        ''' report problems.
        ''' </summary>
        Private Function LoadDataFromFile(ByRef theData As Emissions, _
             Optional ByVal raiseErrorMsgs As Boolean = True) As Boolean
            Me.mLoadCount += 1
            ' Clearing first means a failed read never leaves an older tree behind in the cache.
            Me.mEmissionsDataWeakRef.Target = Nothing

            Dim theWrapper As New EmissionsWrapper
            ' The function's own name serves as its result variable, so this assignment is also
            ' the return value.
            LoadDataFromFile = theWrapper.ReadFromFile(mFilename, raiseErrorMsgs)
            If LoadDataFromFile Then
                ' The caller's strong reference through theData is what keeps the tree alive until
                ' it is first used.
                Me.mEmissionsDataWeakRef.Target = theWrapper.RawEmissions
                theData = theWrapper.RawEmissions
            End If
        End Function

        'Parse: Initial assessment of history file. Determine file type
        'and the ORISID and unitStack identifiers.  Determine if it is a history file or OpQuarter.
        Private Function Parse(ByVal raiseErrorMsgs As Boolean) As Boolean
            ' Starts from Unknown, so every path that does not reach a recognised format reports
            ' Unknown.
            mFileFormat = HistoryFileFormatVersion.Unknown

            Dim theData As Emissions = Nothing
            ' An EDR file is expected to fail this XML read. The Else branch treats that failure
            ' as the cue to try EDR.
            Dim passedVal As Boolean = Me.LoadDataFromFile(theData, raiseErrorMsgs)
            ' Collects distinct IDs from whichever format is read. An empty list makes Parse fail
            ' even when the format was recognised.
            Dim tempList As New Generic.List(Of String)
            If passedVal = True Then

                ' A schema version outside the listed cases leaves the format Unknown, but ORIS,
                ' quarter and IDs are still read. Parse can then succeed, and GetHourlyData sends
                ' such a file to the XML reader.
                Select Case theData.Version_
                    Case Emissions.EmissionsSchemaVersionType_.Item10
                        mFileFormat = HistoryFileFormatVersion.ECMPS_Emissions_10
                    Case Emissions.EmissionsSchemaVersionType_.Item11
                        mFileFormat = HistoryFileFormatVersion.ECMPS_Emissions_11
                    Case Emissions.EmissionsSchemaVersionType_.Item12
                        mFileFormat = HistoryFileFormatVersion.ECMPS_Emissions_12
                    Case Emissions.EmissionsSchemaVersionType_.Item13
                        mFileFormat = HistoryFileFormatVersion.ECMPS_Emissions_13
                    Case Emissions.EmissionsSchemaVersionType_.Item14
                        mFileFormat = HistoryFileFormatVersion.ECMPS_Emissions_14
                    Case Emissions.EmissionsSchemaVersionType_.Item15
                        mFileFormat = HistoryFileFormatVersion.ECMPS_Emissions_15
                    Case Emissions.EmissionsSchemaVersionType_.Item16
                        mFileFormat = HistoryFileFormatVersion.ECMPS_Emissions_16
                    Case Emissions.EmissionsSchemaVersionType_.Item17
                        mFileFormat = HistoryFileFormatVersion.ECMPS_Emissions_17
                    Case Emissions.EmissionsSchemaVersionType_.Item18
                        mFileFormat = HistoryFileFormatVersion.ECMPS_Emissions_18
                End Select
                mORIS = CInt(theData.ORISCode)
                mFirstDateInQuarter = theData.FirstDateInQuarter_()


                ' IDs are gathered from summary rows only, in order of first appearance. A unit
                ' that has hourly data but no summary row is not listed.
                For Each summaryValueDatum In theData.SummaryValueData

                    If Not tempList.Contains(summaryValueDatum.UnitStackPipeID_) Then tempList.Add(summaryValueDatum.UnitStackPipeID_)

                    'IF CERRED AND NOT MATS TEST WAS RECORDED FOR THE OPQUARTER, CONSIDER AN OPQUARTER
                    If summaryValueDatum.ParameterCode = XmlEmissions.SummaryValueParameterCodeType.MATS_TEST_REPORTED Then
                        ' Once True it stays True for the file; a zero or negative total in a
                        ' later row does not clear it.
                        If summaryValueDatum.CurrentReportingPeriodTotal_ > 0 Then mIsOpQuarter = True
                    End If
                Next

            Else 'Not XML File, check for EDR File
                ' Reset so the EDR attempt starts fresh after the XML failure.
                passedVal = True
                Dim TR As System.IO.TextReader = Nothing
                Try
                    ' An open failure here is always reported as BOD-0101, independent of
                    ' raiseErrorMsgs.
                    TR = New IO.StreamReader(mFilename)
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0101", String.Format("Can't open or read file '{0}': {1}.", Me.Filename, ex.Message))
                    passedVal = False
                End Try

                If passedVal Then
                    Try
                        ' The first line must be the header record. Its record type decides
                        ' whether the file is EDR at all.
                        Dim line As String = TR.ReadLine

                        'Get first row, set the orisID, year, and quarter.
                        Dim rtc As Integer = EDRFunctions.ParseRTC(line)

                        'Check to see that file is actually an EDR file
                        If rtc = 100 Then
                            ' The header gives a six-character integer at position 4, a
                            ' one-character quarter at 10 and a four-character integer at 11.
                            Dim setYear As Nullable(Of Integer) = EDRFunctions.ParseInteger(line, 4, 6)
                            Dim setQtr As Nullable(Of Integer) = EDRFunctions.ParseInteger(line, 10, 1)
                            Dim setOris As Nullable(Of Integer) = EDRFunctions.ParseInteger(line, 11, 4)

                            ' All three fields must parse and the quarter must be 1 to 4 before
                            ' the header values are used. When they do not, the file is still
                            ' accepted on its record type alone and keeps the default ORIS and
                            ' date.
                            If setYear.HasValue AndAlso setOris.HasValue AndAlso _
                                                setQtr.HasValue AndAlso _
                                                setQtr.Value >= 1 AndAlso _
                                                setQtr.Value <= 4 Then

                                mORIS = setYear.Value
                                ' The month is the quarter's last month (quarter 2 gives month 6);
                                ' GetFirstDateInQuarter turns that date into the quarter's first
                                ' date.
                                mFirstDateInQuarter = CalendarRoutines.GetFirstDateInQuarter(New Date(setOris.Value, setQtr.Value * 3, 1))
                            End If
                        Else
                            passedVal = False
                        End If

                        'Begin scanning file for unit/stacks/pipe id
                        If passedVal = True Then
                            ' Scans the rest of the file. Blank lines are skipped before the
                            ' record type is parsed.
                            line = TR.ReadLine
                            Do While line IsNot Nothing
                                If line.Length > 0 Then
                                    rtc = EDRFunctions.ParseRTC(line)
                                    ' Only record types 503 and 504 contribute IDs, read from the
                                    ' six characters at position 4; duplicates are dropped.
                                    If rtc = 504 OrElse rtc = 503 Then
                                        Dim uspID As String = EDRFunctions.ParseString(line, 4, 6)
                                        If Not tempList.Contains(uspID) Then tempList.Add(uspID)
                                    End If
                                End If
                                line = TR.ReadLine
                            Loop
                        End If

                        If passedVal = True Then
                            ' EDR is claimed only after the whole file has been scanned without an
                            ' exception.
                            mFileFormat = HistoryFileFormatVersion.EDR
                        End If
                    Catch ex As Exception
                        ' Any exception raised while reading or parsing the lines lands here, and
                        ' the file is reported as not EDR.
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0102", _
                            String.Format("Can't parse file '{0}'. File is not an EDR file.", Me.Filename), ex.Message)
                        passedVal = False
                    Finally
                        ' Closing in Finally releases the file even when parsing throws, which
                        ' matters because GetHourlyData_EDR reopens the same path later.
                        If (TR IsNot Nothing) Then TR.Close()
                        TR = Nothing
                    End Try
                End If
            End If

            If passedVal Then
                ' A recognised file with no IDs is treated as not parseable, which also leaves
                ' mUnitStackPipeIDs as Nothing.
                If tempList.Count = 0 Then
                    Return False
                Else
                    mUnitStackPipeIDs = tempList.ToArray
                End If
            End If

            Return passedVal
        End Function

        ''' <summary>
        ''' Routes on FileFormat only. EDR files take the fixed-column reader; every other format,
        ''' including Unknown, takes the XML reader, which returns Nothing when the file cannot be
        ''' loaded. Only uspID filters rows, and beginDate and endDate size the array.
        ''' </summary>
        Public Function GetHourlyData(ByVal oris As Integer, ByVal uspID As String, _
             ByVal beginDate As Date, ByVal endDate As Date, ByVal keyForDPA As String, _
             ByVal useMCs As Boolean, ByVal historyParam As HistoryLoadableHourlyParameter, _
             Optional ByVal gasoilFuelCode As String = Nothing) As IDPA

            If Me.FileFormat = HistoryFileFormatVersion.EDR Then
                Return Me.GetHourlyData_EDR(oris, uspID, beginDate, endDate, keyForDPA, useMCs, _
                      historyParam, gasoilFuelCode)
            Else
                Return Me.GetHourlyData_XML(oris, uspID, beginDate, endDate, keyForDPA, useMCs, _
                      historyParam, gasoilFuelCode)
            End If
        End Function

        '############################################################################
        '############################################################################
        'XXXX EDR-HISTORY (do not modify)
        '############################################################################
        '############################################################################

        Private Function GetHourlyData_EDR(ByVal orisCode As Integer, ByVal uspID As String, _
             ByVal beginDate As Date, ByVal endDate As Date, ByVal keyForDPA As String, _
             ByVal useMCs As Boolean, ByVal historyParam As HistoryLoadableHourlyParameter, _
             Optional ByVal gasoilFuelCode As String = Nothing) As IDPA

            Dim passedVal As Boolean = True
            ' One slot per hour with both ends included. Example: begin 00:00 and end 23:00 on the
            ' same day gives a DateDiff of 23, so 24 slots.
            Dim DPA_size As Integer = CType(DateDiff(DateInterval.Hour, beginDate, endDate), Integer) + 1

            'Init DPA with defaults
            Dim historyDPAText As DPA(Of String) = Nothing
            ' The Select below creates at most one of these three arrays. The first one that is
            ' not Nothing becomes the result.
            Dim historyDPANumeric As DPANumeric(Of TermiteDecimal) = Nothing
            Dim historyDPATermiteMC As DPANumeric(Of TermiteDecimalMC) = Nothing

            ' O2 dry and O2 wet share record type 211, so their rows have to be told apart by the
            ' basis code.
            Dim usingO2wet_or_O2dry As Boolean = False
            ' Set for raw SO2, NOx and flow. For these, substituted-data codes are stored as the
            ' generic SubstitutedData code.
            Dim usingFormulaIDs As Boolean = False

            Select Case historyParam
                'Simple numeric failsafes (HourlyOperatingData)
                Case HistoryLoadableHourlyParameter.Unit_FuelCode
                    historyDPAText = New DPA(Of String)("[BOD-108]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    ' Hours with no matching row keep this default: Nothing here, 0 for the plain
                    ' numeric parameters below.
                    historyDPAText.SetAllValues(Nothing, False)
                Case HistoryLoadableHourlyParameter.Unit_Time, HistoryLoadableHourlyParameter.Unit_HIRate, _
                     HistoryLoadableHourlyParameter.Unit_Load, HistoryLoadableHourlyParameter.Unit_LoadBin, _
                     HistoryLoadableHourlyParameter.Unit_CommonStackLoadBin
                    historyDPANumeric = New DPANumeric(Of TermiteDecimal)("[BOD-109]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    ' A zero default means hours missing from the file read as zero time, load or
                    ' rate rather than as missing.
                    historyDPANumeric.SetAllValues(0, False)
                    'Simple numeric w/ MC failsafes 
                Case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC, _
                     HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC, _
                     HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC, _
                     HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC, _
                     HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC, _
                     HistoryLoadableHourlyParameter.CO2_ValueWithMC, _
                     HistoryLoadableHourlyParameter.O2Dry_ValueWithMC, _
                     HistoryLoadableHourlyParameter.O2Wet_ValueWithMC, _
                     HistoryLoadableHourlyParameter.Moisture_ValueWithMC, _
                     HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC, _
                     HistoryLoadableHourlyParameter.Flow_ValueRawWithMC
                    historyDPATermiteMC = New DPANumeric(Of TermiteDecimalMC)("[BOD-0110]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    ' Monitor-coded parameters default to a null value with the NullValue code.
                    ' This separates "no row found" from a reported zero.
                    historyDPATermiteMC.SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)

                    usingO2wet_or_O2dry = ((historyParam = HistoryLoadableHourlyParameter.O2Dry_ValueWithMC) OrElse _
                                           (historyParam = HistoryLoadableHourlyParameter.O2Wet_ValueWithMC))

                    Select Case historyParam
                        Case HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC, _
                             HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC, _
                             HistoryLoadableHourlyParameter.Flow_ValueRawWithMC
                            usingFormulaIDs = True
                    End Select

                    'Simple numeric w/ MC failsafes  HOURLYFUELFLOWDATA
                Case HistoryLoadableHourlyParameter.Oil_MassFlowRate, HistoryLoadableHourlyParameter.Oil_MassFlowRateCode, _
                      HistoryLoadableHourlyParameter.Oil_HIRate, HistoryLoadableHourlyParameter.Oil_VolFlowRate, _
                      HistoryLoadableHourlyParameter.Oil_VolFlowRateCode, HistoryLoadableHourlyParameter.Oil_Time, _
                      HistoryLoadableHourlyParameter.Gas_FlowRate, HistoryLoadableHourlyParameter.Gas_FlowRateCode, _
                           HistoryLoadableHourlyParameter.Gas_HIRate, HistoryLoadableHourlyParameter.Gas_Time
                    historyDPATermiteMC = New DPANumeric(Of TermiteDecimalMC)("[BOD-0112]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    historyDPATermiteMC.SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)

                    'MATS - NOT valid EDR pramameters
                Case HistoryLoadableHourlyParameter.Unit_MATSOpCode
                    ' The array is still created and returned with its defaults, but
                    ' GetHourlyData_EDR_GetFieldInfo has no layout for this parameter, so the file
                    ' scan never runs.
                    historyDPAText = New DPA(Of String)("[BOD-0132]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    historyDPAText.SetAllValues(Nothing, False)
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                        "BOD-0133", _
                        "Can't load historical data. MATS operating code is not a valid flat EDR file field.", _
                        "Key=" & keyForDPA)

                Case HistoryLoadableHourlyParameter.SO2MATSlbmmBtu_ValueRawWithMC, HistoryLoadableHourlyParameter.SO2MATSlbMW_ValueRawWithMC, _
                     HistoryLoadableHourlyParameter.PMconc_ValueWithMC, _
                     HistoryLoadableHourlyParameter.PMMATSlbmmBtu_ValueRawWithMC, HistoryLoadableHourlyParameter.PMMATSlbMW_ValueRawWithMC
                    ' Same pattern as the MATS operating code: an array of defaults plus a
                    ' warning. The field lookup rejects these parameters too.
                    historyDPATermiteMC = New DPANumeric(Of TermiteDecimalMC)("[BOD-0134]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    historyDPATermiteMC.SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                        "BOD-0135", _
                        "Can't load historical data. MATS emissions are not valid flat EDR file fields.", _
                        "Key=" & keyForDPA)

                    'Problems that prevent loading data (cannot initialize DPA)
                Case Else
                    ' No array is created here. The field lookup also rejects every parameter that
                    ' reaches this branch, so the method returns Nothing.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                         "BOD-0113", _
                         "Can't load historical data. PMA and substitute data may be incorrect.", _
                         "Key=" & keyForDPA, _
                         "FirstDate=" & beginDate, _
                         "LastDate=" & endDate)
                    Exit Select
            End Select

            Dim foundAnyValue As Boolean = False
            ' At most two passes. The second runs only for Unit_Load when the first pass found no
            ' numeric value, and it asks for the alternate load column.
            For tryCount As Integer = 0 To 1
                If passedVal = False Then Exit For
                Dim rtc, yymmddhhStart, valueStart, valueTextStart, valueLength As Integer
                Dim modcStart, O2basisStart, gasoilFuelCodeStart As Integer
                ' Fills the record type and field positions for this parameter; a position of zero
                ' means the field is absent. If the lookup fails, the file is still opened below
                ' and then closed by the ElseIf branch.
                passedVal = passedVal And Me.GetHourlyData_EDR_GetFieldInfo(historyParam, _
                      tryCount = 1, rtc, yymmddhhStart, valueStart, valueTextStart, valueLength, modcStart, _
                      O2basisStart, gasoilFuelCodeStart)

                Dim TR As System.IO.TextReader = Nothing
                Try
                    TR = New IO.StreamReader(mFilename)
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0103", _
                         String.Format("Can't open or read file '{0}'.", Me.Filename))
                    passedVal = False
                End Try

                If passedVal = True Then
                    MessageRaising.RaiseMessage(SeverityLevel.Verbose, _
                         "BOD-0106", String.Format("Loading '{0}' data from '{1}'.", keyForDPA, Me.Filename))
                    ' Kept False during the scan, so an exception leaves the pass marked failed.
                    ' It becomes True only after the last line has been read.
                    passedVal = False
                    Try
                        Dim line As String = TR.ReadLine
                        Do While line IsNot Nothing
                            If line.Length > 0 Then
                                Dim rowRTC As Integer = EDRFunctions.ParseRTC(line)
                                ' A row counts only when its record type matches the parameter's
                                ' and its six-character ID at position 4 equals uspID exactly.
                                If rtc = rowRTC AndAlso EDRFunctions.ParseString(line, 4, 6) = uspID Then
                                    Dim yyyymmddhh As Date
                                    Dim setValue As Nullable(Of Decimal) = Nothing
                                    Dim setValueText As String = Nothing
                                    Dim setMODCValue As Nullable(Of Integer) = Nothing
                                    Dim setO2basis As String = Nothing
                                    Dim setGasoilFuelCode As String = Nothing

                                    ' The hour-stamp position depends on the record type: 16 for
                                    ' monitor records, 10 for operating records, 13 for fuel and
                                    ' derived records.
                                    yyyymmddhh = EDRFunctions.ParseYYMMDDHH(line, yymmddhhStart)

                                    ' The layout sets either valueStart or valueTextStart, never
                                    ' both. Only numeric parses count toward foundAnyValue.
                                    If valueStart >= 1 AndAlso valueLength >= 1 Then
                                        setValue = EDRFunctions.ParseDecimal(line, valueStart, valueLength)
                                        foundAnyValue = foundAnyValue OrElse (setValue.HasValue)
                                    ElseIf valueTextStart >= 1 AndAlso valueLength >= 1 Then
                                        setValueText = EDRFunctions.ParseString(line, valueTextStart, valueLength)
                                    End If
                                    ' The MODC is two characters, the O2 basis two and the fuel
                                    ' code three; each is read only when the layout gives it a
                                    ' position.
                                    If modcStart >= 1 Then setMODCValue = EDRFunctions.ParseInteger(line, modcStart, 2)
                                    If O2basisStart >= 1 Then setO2basis = EDRFunctions.ParseString(line, O2basisStart, 2)
                                    If gasoilFuelCodeStart >= 1 Then setGasoilFuelCode = EDRFunctions.ParseString(line, gasoilFuelCodeStart, 3)

                                    Dim isO2basisCorrect As Boolean = True
                                    If usingO2wet_or_O2dry Then
                                        'Check O2 dry/wet code. If Dry, dataParam must be O2Dry_ValueWithMC. 
                                        'If Wet, dataParam must be O2Wet_ValueWithMC.
                                        Dim desiredO2Parameter As Boolean
                                        ' A blank basis is accepted for both O2 parameters and any
                                        ' code other than D or W rejects the row. Example: a W row
                                        ' while loading O2Dry_ValueWithMC is skipped.
                                        If String.IsNullOrEmpty(setO2basis) Then
                                            desiredO2Parameter = True
                                        ElseIf setO2basis = "D" AndAlso historyParam = HistoryLoadableHourlyParameter.O2Dry_ValueWithMC Then
                                            desiredO2Parameter = True
                                        ElseIf setO2basis = "W" Then
                                            desiredO2Parameter = (historyParam = HistoryLoadableHourlyParameter.O2Wet_ValueWithMC)
                                        Else
                                            desiredO2Parameter = False
                                        End If
                                        isO2basisCorrect = desiredO2Parameter
                                    End If

                                    Dim isGasOilFuelCodeCorrect As Boolean = True
                                    ' The fuel filter applies only when the caller names a fuel
                                    ' code. Rows with a blank code pass, and the comparison
                                    ' ignores case, so 'oil' matches 'OIL'.
                                    If Not (String.IsNullOrEmpty(gasoilFuelCode)) Then
                                        isGasOilFuelCodeCorrect = (String.IsNullOrEmpty(setGasoilFuelCode) OrElse _
                                             String.Compare(setGasoilFuelCode, gasoilFuelCode, True) = 0)
                                    End If

                                    ' When several rows carry the same hour, the later row
                                    ' overwrites the earlier one.
                                    If isO2basisCorrect AndAlso isGasOilFuelCodeCorrect Then
                                        If Not historyDPATermiteMC Is Nothing Then
                                            ' With a MODC, the value is stored together with its
                                            ' converted monitor code. Without one, SetValueN
                                            ' stores the value alone.
                                            If setMODCValue.HasValue Then
                                                ' CType maps the parsed number onto MODCEnum by its
                                                ' underlying value, and the conversion does not
                                                ' check that a named member exists.
                                                Dim termiteMCData As MCFunctions.MCEnum = MODCFunctions.ConvertMODCToMC(CType(setMODCValue.Value, MODCFunctions.MODCEnum))
                                                'Override MC if usingFormulaIDs AND MC is substituted data
                                                If usingFormulaIDs AndAlso MCFunctions.IsMonitorCodeSubstitutedData(termiteMCData) Then termiteMCData = MCFunctions.MCEnum.SubstitutedData
                                                historyDPATermiteMC.SetVMC(yyyymmddhh, _
                                                     New TermiteDecimalMC(setValue, termiteMCData))
                                            Else
                                                historyDPATermiteMC.SetValueN(yyyymmddhh, setValue)
                                            End If
                                        ElseIf Not historyDPANumeric Is Nothing Then
                                            historyDPANumeric.SetValue(yyyymmddhh, setValue)
                                        ElseIf Not historyDPAText Is Nothing Then
                                            historyDPAText.SetValue(yyyymmddhh, setValueText)
                                        End If
                                    End If
                                End If
                            End If
                            line = TR.ReadLine
                        Loop
                        passedVal = True

                    Catch ex As Exception
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BOD-0104", _
                            String.Format("Can't parse file '{0}'.", Me.Filename), ex.Message)
                        passedVal = False
                    Finally
                        If (TR IsNot Nothing) Then TR.Close()
                        TR = Nothing
                    End Try
                ElseIf TR IsNot Nothing Then
                    TR.Close()
                End If

                ' Example: a Unit_Load pass over the six characters at 22 that parses no number
                ' triggers a second pass reading the six characters at 28. Any other parameter, or
                ' a load pass that found a value, stops after one pass.
                If foundAnyValue OrElse historyParam <> HistoryLoadableHourlyParameter.Unit_Load Then Exit For
            Next

            ' A scan that fails partway still returns its array, holding whatever was written
            ' before the failure.
            If Not historyDPATermiteMC Is Nothing Then
                Return historyDPATermiteMC
            ElseIf Not historyDPANumeric Is Nothing Then
                Return historyDPANumeric
            ElseIf Not historyDPAText Is Nothing Then
                Return historyDPAText
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Translates a parameter into the fixed layout of its EDR record: record type, hour-stamp
        ''' position, value position and length, and optional MODC, O2-basis and fuel-code
        ''' positions. All outputs are zeroed first, so a field the parameter lacks reads as
        ''' position 0 and the scanner skips it. getAlternateField affects only Unit_Load. Returns
        ''' False, after a warning, for parameters that have no EDR layout.
        ''' </summary>
        Private Function GetHourlyData_EDR_GetFieldInfo(ByVal historyParam As HistoryLoadableHourlyParameter, _
             ByVal getAlternateField As Boolean, ByRef rtc As Integer, ByRef yymmddhhStart As Integer, _
             ByRef valueStart As Integer, ByRef valueTextStart As Integer, ByRef valueLength As Integer, _
             ByRef modcStart As Integer, ByRef o2basisStart As Integer, ByRef gasoilFuelCodeStart As Integer) As Boolean

            Dim passedVal As Boolean = True
            rtc = 0
            yymmddhhStart = 0
            valueStart = 0
            valueTextStart = 0
            valueLength = 0
            modcStart = 0
            o2basisStart = 0
            gasoilFuelCodeStart = 0

            Select Case historyParam
                'Simple numeric w/ MC failsafes 
                Case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC
                    ' Adjusted and raw SO2 share record 200 and the MODC at 41. They differ only
                    ' in the value column: 35 for adjusted, 29 for raw.
                    rtc = 200
                    yymmddhhStart = 16
                    valueStart = 35
                    valueLength = 6
                    modcStart = 41
                Case HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC
                    rtc = 200
                    yymmddhhStart = 16
                    valueStart = 29
                    valueLength = 6
                    modcStart = 41
                Case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC
                    ' Adjusted and raw NOx share record 201 and the MODC at 30. Adjusted reads
                    ' from 32, raw from 24.
                    rtc = 201
                    yymmddhhStart = 16
                    valueStart = 32
                    valueLength = 6
                    modcStart = 30
                Case HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC
                    rtc = 201
                    yymmddhhStart = 16
                    valueStart = 24
                    valueLength = 6
                    modcStart = 30
                Case HistoryLoadableHourlyParameter.CO2_ValueWithMC
                    rtc = 202
                    yymmddhhStart = 16
                    valueStart = 24
                    valueLength = 6
                    modcStart = 30
                Case HistoryLoadableHourlyParameter.O2Dry_ValueWithMC, HistoryLoadableHourlyParameter.O2Wet_ValueWithMC
                    ' Dry and wet O2 read the same fields of record 211. The basis code at 31
                    ' decides which rows belong to each.
                    rtc = 211
                    yymmddhhStart = 16
                    valueStart = 24
                    valueLength = 5
                    modcStart = 29
                    o2basisStart = 31
                Case HistoryLoadableHourlyParameter.Moisture_ValueWithMC
                    rtc = 212
                    yymmddhhStart = 16
                    valueStart = 24
                    valueLength = 5
                    modcStart = 32
                Case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC
                    ' Flow values are ten characters wide. Adjusted reads from 39, raw from 29,
                    ' and both take the MODC at 56.
                    rtc = 220
                    yymmddhhStart = 16
                    valueStart = 39
                    valueLength = 10
                    modcStart = 56
                Case HistoryLoadableHourlyParameter.Flow_ValueRawWithMC
                    rtc = 220
                    yymmddhhStart = 16
                    valueStart = 29
                    valueLength = 10
                    modcStart = 56

                    'Simple numeric failsafes (HourlyOperatingData)
                Case HistoryLoadableHourlyParameter.Unit_FuelCode
                    rtc = 300
                    yymmddhhStart = 10
                    valueTextStart = 64
                    valueLength = 3
                ' The primary load field starts at 22. The alternate at 28 is used on the
                ' scanner's second pass when the primary gave no value.
                Case HistoryLoadableHourlyParameter.Unit_Load
                    rtc = 300
                    yymmddhhStart = 10
                    valueStart = 22
                    If getAlternateField Then valueStart = 28
                    valueLength = 6
                ' LoadBin and CommonStackLoadBin read the same two characters at 34, so both give
                ' identical series from an EDR file.
                Case HistoryLoadableHourlyParameter.Unit_LoadBin
                    rtc = 300
                    yymmddhhStart = 10
                    valueStart = 34
                    valueLength = 2
                Case HistoryLoadableHourlyParameter.Unit_Time
                    rtc = 300
                    yymmddhhStart = 10
                    valueStart = 18
                    valueLength = 4
                Case HistoryLoadableHourlyParameter.Unit_CommonStackLoadBin
                    rtc = 300
                    yymmddhhStart = 10
                    valueStart = 34
                    valueLength = 2
                Case HistoryLoadableHourlyParameter.Unit_HIRate
                    rtc = 300
                    yymmddhhStart = 10
                    valueStart = 36
                    valueLength = 7

                    'Simple numeric w/ MC failsafes  HOURLYFUELFLOWDATA
                Case HistoryLoadableHourlyParameter.Oil_MassFlowRate
                    ' Oil (302) and gas (303) records use the same positions for flow rate, flow
                    ' code, heat input and usage time. Every fuel field carries the fuel code at
                    ' 56 so the scanner can filter by fuel.
                    rtc = 302
                    yymmddhhStart = 13
                    valueStart = 21
                    valueLength = 10
                    gasoilFuelCodeStart = 56
                Case HistoryLoadableHourlyParameter.Oil_MassFlowRateCode
                    rtc = 302
                    yymmddhhStart = 13
                    valueStart = 31
                    valueLength = 1
                    gasoilFuelCodeStart = 56
                Case HistoryLoadableHourlyParameter.Oil_VolFlowRate
                    rtc = 302
                    yymmddhhStart = 13
                    valueStart = 59
                    valueLength = 10
                    gasoilFuelCodeStart = 56
                Case HistoryLoadableHourlyParameter.Oil_VolFlowRateCode
                    rtc = 302
                    yymmddhhStart = 13
                    valueStart = 74
                    valueLength = 1
                    gasoilFuelCodeStart = 56
                Case HistoryLoadableHourlyParameter.Oil_Time
                    rtc = 302
                    yymmddhhStart = 13
                    valueStart = 52
                    valueLength = 4
                    gasoilFuelCodeStart = 56
                Case HistoryLoadableHourlyParameter.Oil_HIRate
                    rtc = 302
                    yymmddhhStart = 13
                    valueStart = 45
                    valueLength = 7
                    gasoilFuelCodeStart = 56
                Case HistoryLoadableHourlyParameter.Gas_FlowRate
                    rtc = 303
                    yymmddhhStart = 13
                    valueStart = 21
                    valueLength = 10
                    gasoilFuelCodeStart = 56
                Case HistoryLoadableHourlyParameter.Gas_FlowRateCode
                    rtc = 303
                    yymmddhhStart = 13
                    valueStart = 31
                    valueLength = 1
                    gasoilFuelCodeStart = 56
                Case HistoryLoadableHourlyParameter.Gas_Time
                    rtc = 303
                    yymmddhhStart = 13
                    valueStart = 52
                    valueLength = 4
                    gasoilFuelCodeStart = 56
                Case HistoryLoadableHourlyParameter.Gas_HIRate
                    rtc = 303
                    yymmddhhStart = 13
                    valueStart = 45
                    valueLength = 7
                    gasoilFuelCodeStart = 56

                    'DERIVEDHOURLYVALUEDATA
                Case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC
                    ' NOx rate comes from record 320, with its hour stamp at 13 and its MODC at
                    ' 53.
                    rtc = 320
                    yymmddhhStart = 13
                    valueStart = 42
                    valueLength = 6
                    modcStart = 53

                    'Unavailable fuel information with monitor code data in the EDR format
                Case HistoryLoadableHourlyParameter.Oil_MassFlowRateWithMC, _
                     HistoryLoadableHourlyParameter.Oil_VolFlowRateWithMC, HistoryLoadableHourlyParameter.Gas_FlowRateWithMC
                    ' These monitor-coded fuel parameters have no EDR layout. GetHourlyData_EDR
                    ' creates no array for them either, so it returns Nothing.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BOD-0136", _
                         "Fuel data with monitor codes is unsupported for EDR 2.", _
                         "Param=" & historyParam.ToString)
                    passedVal = False

                    'Default
                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BOD-0107", _
                         "Can't load historical data. Unrecognized history parameter.", _
                         "Param=" & historyParam.ToString)
                    passedVal = False
            End Select
            Return passedVal
        End Function

        '############################################################################
        '############################################################################
        'XXXX XML-HISTORY (do not modify)
        '############################################################################
        '############################################################################

        Private Function GetHourlyData_XML(ByVal orisCode As Integer, ByVal uspID As String, _
             ByVal beginDate As Date, ByVal endDate As Date, ByVal keyForDPA As String, _
             ByVal useMCs As Boolean, ByVal historyParam As HistoryLoadableHourlyParameter, _
             Optional ByVal gasoilFuelCode As String = Nothing) As IDPA

            ' Each branch creates the array over the requested hours, fills its defaults, runs the
            ' matching loader, and refills the defaults if the loader returns False. A failed load
            ' is therefore never returned half-filled. Loaders write only hours that appear in the
            ' file.
            Dim passedVal As Boolean = True
            ' Reading EmissionsData here may reload the file. Unlike the EDR path, this path
            ' returns Nothing when the file cannot be read.
            If Me.EmissionsData Is Nothing Then Return Nothing
            Dim DPA_size As Integer = CType(DateDiff(DateInterval.Hour, beginDate, endDate), Integer) + 1

            'Start load 
            Dim historyDPA As Lantarel.Common.General.IDPA = Nothing
            Select Case historyParam
                Case HistoryLoadableHourlyParameter.Unit_HIRate
                    historyDPA = New DPANumeric(Of TermiteDecimal)("[BOD-0114]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    DirectCast(historyDPA, DPANumeric(Of TermiteDecimal)).SetAllValues(TermiteDecimal.Null, False)
                    passedVal = passedVal And Me.LoadDHVIntoDPA(orisCode, uspID, historyParam, _
                         DirectCast(historyDPA, IDPANumeric))
                    ' Heat-input rate keeps Null for hours without a derived HI row.
                    If Not passedVal Then DirectCast(historyDPA, DPANumeric(Of TermiteDecimal)).SetAllValues(TermiteDecimal.Null, False)

                Case HistoryLoadableHourlyParameter.SO2lbhr_FormulaID, HistoryLoadableHourlyParameter.Unit_FuelCode, _
                      HistoryLoadableHourlyParameter.Unit_MATSOpCode
                    historyDPA = New DPA(Of String)("[BOD-0043]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    DirectCast(historyDPA, DPA(Of String)).SetAllValues(Nothing, False)
                    passedVal = passedVal And Me.LoadHODIntoDPA(orisCode, uspID, historyParam, _
                         DirectCast(historyDPA, DPA(Of String)))
                    If Not passedVal Then DirectCast(historyDPA, DPA(Of String)).SetAllValues(Nothing, False)

                Case HistoryLoadableHourlyParameter.Unit_Time, HistoryLoadableHourlyParameter.Unit_Load, _
                     HistoryLoadableHourlyParameter.Unit_LoadBin, HistoryLoadableHourlyParameter.Unit_CommonStackLoadBin
                    historyDPA = New DPANumeric(Of TermiteDecimal)("[BOD-0044]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    ' Time and load default to 0 for hours with no record, but a failed load
                    ' resets the whole series to Null instead.
                    DirectCast(historyDPA, DPANumeric(Of TermiteDecimal)).SetAllValues(0, False)
                    passedVal = passedVal And Me.LoadHODIntoDPA(orisCode, uspID, historyParam, _
                         DirectCast(historyDPA, Lantarel.Common.General.IDPANumeric))
                    If Not passedVal Then DirectCast(historyDPA, DPANumeric(Of TermiteDecimal)).SetAllValues(TermiteDecimal.Null, False)

                Case HistoryLoadableHourlyParameter.Oil_VolFlowRateUOM, HistoryLoadableHourlyParameter.Oil_DensityUOM
                    ' These parameters are not read from the file at all. A warning is raised and
                    ' an array filled with Nothing is returned.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, _
                         "BOD-0045", String.Format("BETA VERSION: {0} is not loading historical data from a local ECMPS database. " & _
                         "{0} will assume the unit did not operate in prior quarters. " & _
                         "This will affect PMA (% availability) and any substituted data. A future version " & _
                         "will include this capability.", My.Application.Info.ProductName), "Key=" & keyForDPA, _
                         "FirstDate=" & beginDate, "LastDate=" & endDate)
                    'Add other placeholders here if needed
                    historyDPA = New DPA(Of String)("[BOD-0046]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    DirectCast(historyDPA, DPA(Of String)).SetAllValues(Nothing, False)

                Case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC, _
                     HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC, _
                     HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC, _
                     HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC, _
                     HistoryLoadableHourlyParameter.O2Dry_ValueWithMC, HistoryLoadableHourlyParameter.O2Wet_ValueWithMC, _
                     HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC, HistoryLoadableHourlyParameter.Flow_ValueRawWithMC
                    historyDPA = New DPANumeric(Of TermiteDecimalMC)("[BOD-0047]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)
                    passedVal = passedVal And Me.LoadMHVIntoDPA(orisCode, uspID, historyParam, _
                         DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)))
                    If Not passedVal Then DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)

                Case HistoryLoadableHourlyParameter.SO2ppm_MODC, HistoryLoadableHourlyParameter.NOxppm_MODC, _
                     HistoryLoadableHourlyParameter.CO2_MODC, HistoryLoadableHourlyParameter.O2Dry_MODC, _
                     HistoryLoadableHourlyParameter.O2Wet_MODC
                    historyDPA = New DPA(Of Nullable(Of MODCFunctions.MODCEnum))("[BOD-0120]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    ' Hours without an accepted MODC stay Nothing.
                    DirectCast(historyDPA, DPA(Of Nullable(Of MODCFunctions.MODCEnum))).SetAllValues(Nothing, False)
                    passedVal = passedVal And Me.LoadMHVMODCIntoDPA(orisCode, uspID, historyParam, _
                          DirectCast(historyDPA, DPA(Of Nullable(Of MODCFunctions.MODCEnum))))
                    If Not passedVal Then DirectCast(historyDPA, DPA(Of Nullable(Of MODCFunctions.MODCEnum))).SetAllValues(Nothing, False)

                Case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC
                    historyDPA = New DPANumeric(Of TermiteDecimalMC)("[BOD-0048]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)
                    passedVal = passedVal And Me.LoadDHVIntoDPA(orisCode, uspID, historyParam, _
                         DirectCast(historyDPA, IDPANumeric))
                    If Not passedVal Then DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)

                Case HistoryLoadableHourlyParameter.NOxRate_MID
                    historyDPA = New DPA(Of String)("[BOD-0143]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    ' Monitoring system IDs default to empty strings rather than Nothing.
                    DirectCast(historyDPA, DPA(Of String)).SetAllValues(String.Empty, False)
                    passedVal = passedVal And Me.LoadDHVIntoDPA(orisCode, uspID, historyParam, _
                         DirectCast(historyDPA, DPA(Of String)))
                    If Not passedVal Then DirectCast(historyDPA, DPA(Of String)).SetAllValues(String.Empty, False)

                Case HistoryLoadableHourlyParameter.CO2_ValueWithMC, HistoryLoadableHourlyParameter.Moisture_ValueWithMC
                    historyDPA = New DPANumeric(Of TermiteDecimalMC)("[BOD-0049]", beginDate, DPA_size, _
                        TimeInterval.OneHour, keyForDPA)
                    DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)
                    ' CO2 and moisture take two passes: monitor hourly values first, then derived
                    ' values, which overwrite value and code for every hour that has a derived
                    ' row. If the monitor pass fails, the reset array is returned at once and the
                    ' derived pass is skipped.
                    passedVal = passedVal And LoadMHVIntoDPA(orisCode, uspID, historyParam, _
                         DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)))
                    If Not passedVal Then
                        DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)
                        Return DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC))
                    End If
                    passedVal = passedVal And Me.LoadDHVIntoDPA(orisCode, uspID, historyParam, _
                         DirectCast(historyDPA, IDPANumeric))
                    If Not passedVal Then DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)

                Case HistoryLoadableHourlyParameter.Oil_MassFlowRate, HistoryLoadableHourlyParameter.Oil_MassFlowRateCode, _
                     HistoryLoadableHourlyParameter.Oil_MassFlowRateWithMC, _
                     HistoryLoadableHourlyParameter.Gas_FlowRate, HistoryLoadableHourlyParameter.Gas_FlowRateWithMC, _
                     HistoryLoadableHourlyParameter.Oil_VolFlowRate, HistoryLoadableHourlyParameter.Oil_VolFlowRateCode, _
                     HistoryLoadableHourlyParameter.Oil_VolFlowRateWithMC, _
                     HistoryLoadableHourlyParameter.Gas_FlowRateCode, HistoryLoadableHourlyParameter.Oil_Time, HistoryLoadableHourlyParameter.Gas_Time
                    historyDPA = New DPANumeric(Of TermiteDecimalMC)("[BOD-0051]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)
                    ' Fuel parameters are filtered by gasoilFuelCode, which the loader converts to
                    ' the XML fuel code type.
                    passedVal = passedVal And Me.LoadHFFDIntoDPA(orisCode, uspID, historyParam, gasoilFuelCode, _
                         DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)))
                    If Not passedVal Then DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)

                Case HistoryLoadableHourlyParameter.Oil_HIRate, HistoryLoadableHourlyParameter.Gas_HIRate
                    historyDPA = New DPANumeric(Of TermiteDecimalMC)("[BOD-0053]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)
                    passedVal = passedVal And Me.LoadHPFFDIntoDPA(orisCode, uspID, historyParam, gasoilFuelCode, _
                         DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)))
                    If Not passedVal Then DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)

                Case HistoryLoadableHourlyParameter.SO2MATSlbmmBtu_ValueRawWithMC, HistoryLoadableHourlyParameter.SO2MATSlbMW_ValueRawWithMC
                    historyDPA = New DPANumeric(Of TermiteDecimalMC)("[BOD-0137]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)
                    passedVal = passedVal And Me.LoadMATSDHVIntoDPA(orisCode, uspID, historyParam, _
                         DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)))
                    If Not passedVal Then DirectCast(historyDPA, DPANumeric(Of TermiteDecimalMC)).SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCFunctions.MCEnum.NullValue), False)

                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BOD-0054", _
                         "Can't load historical data. PMA and substitute data may be incorrect.", _
                         "Key=" & keyForDPA, _
                         "FirstDate=" & beginDate, _
                         "LastDate=" & endDate)
                    ' Unsupported parameters still get a Null-filled numeric array. This method
                    ' returns Nothing only when the file cannot be loaded.
                    historyDPA = New DPANumeric(Of TermiteDecimal)("[BOD-0055]", beginDate, DPA_size, _
                         TimeInterval.OneHour, keyForDPA)
                    DirectCast(historyDPA, DPANumeric(Of TermiteDecimal)).SetAllValues(TermiteDecimal.Null, False)

            End Select
            Return historyDPA
        End Function

        ''' <summary>
        ''' Copies one operating-record field per hour for uspID into a numeric array; only hours
        ''' with an operating record for the ID are written. An unsupported parameter is rejected at
        ''' the first matching record, so if uspID has no records the method returns True without a
        ''' warning.
        ''' </summary>
        Private Function LoadHODIntoDPA(ByVal orisCode As Integer, ByVal uspID As String, _
             ByVal historyParam As HistoryLoadableHourlyParameter, _
             ByVal targetDPA As IDPANumeric) As Boolean

            ' For Each evaluates EmissionsData once, so the whole loop works on a single tree.
            For Each hourlyOperatingDatum In Me.EmissionsData.HourlyOperatingData
                'see if we need to pull other data
                If hourlyOperatingDatum.UnitStackPipeID_ = uspID Then
                    Select Case historyParam
                        Case HistoryLoadableHourlyParameter.Unit_Time
                            targetDPA.SetValue(hourlyOperatingDatum.DateHour_, hourlyOperatingDatum.OperatingTime_)
                        Case HistoryLoadableHourlyParameter.Unit_Load
                            targetDPA.SetValue(hourlyOperatingDatum.DateHour_, hourlyOperatingDatum.HourLoad_)
                        Case HistoryLoadableHourlyParameter.Unit_LoadBin
                            targetDPA.SetValue(hourlyOperatingDatum.DateHour_, hourlyOperatingDatum.LoadRange_)
                        Case HistoryLoadableHourlyParameter.Unit_CommonStackLoadBin
                            targetDPA.SetValue(hourlyOperatingDatum.DateHour_, hourlyOperatingDatum.CommonStackLoadRange_)
                        Case Else
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, _
                                "BOD-0057", String.Format("Can't load HourlyOperatingData from official data file."), _
                                "Param=" & historyParam.ToString, "Key=" & targetDPA.Key, _
                                "BeginDate=" & targetDPA.BeginDate, "EndDate=" & targetDPA.EndDate)
                            Return False
                    End Select
                End If

            Next
            Return True
        End Function
        ''' <summary>
        ''' Text counterpart, picked by overload resolution when the target is DPA(Of String). It
        ''' loads the fuel code, the MATS startup/shutdown flag or the SO2 formula ID per hour.
        ''' </summary>
        Private Function LoadHODIntoDPA(ByVal orisCode As Integer, ByVal uspID As String, ByVal historyParam As HistoryLoadableHourlyParameter, ByVal targetDPA As DPA(Of String)) As Boolean
            For Each hourlyOperatingDatum In EmissionsData.HourlyOperatingData
                'see if we need to pull other data
                If hourlyOperatingDatum.UnitStackPipeID_ = uspID Then
                    Select Case historyParam
                        Case HistoryLoadableHourlyParameter.Unit_FuelCode
                            targetDPA.SetValue(hourlyOperatingDatum.DateHour_, hourlyOperatingDatum.FuelCode_)
                        Case HistoryLoadableHourlyParameter.Unit_MATSOpCode
                            ' The flag's Item member is stored as an empty string; every other
                            ' member is stored as the name returned by FirstEnumName.
                            If hourlyOperatingDatum.MATSStartupShutdownFlag = MATSStartupShutdownFlagType.Item Then
                                targetDPA.SetValue(hourlyOperatingDatum.DateHour_, "")
                            Else
                                targetDPA.SetValue(hourlyOperatingDatum.DateHour_, FirstEnumName(hourlyOperatingDatum.MATSStartupShutdownFlag))
                            End If
                        Case HistoryLoadableHourlyParameter.SO2lbhr_FormulaID
                            ' Only the hour's first SO2 derived row is used. Exit Select leaves
                            ' both the inner loop and the Select.
                            For Each derivedValue In hourlyOperatingDatum.DerivedHourlyValueData
                                If derivedValue.ParameterCode = DerivedHourlyParameterCodeType.SO2 Then
                                    targetDPA.SetValue(hourlyOperatingDatum.DateHour_, derivedValue.FormulaID_)
                                    Exit Select
                                End If
                            Next
                        Case Else
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BOD-0100", String.Format("Can't load HourlyOperatingData from official data file."), "Param=" & historyParam.ToString, "Key=" & targetDPA.Key, "BeginDate=" & targetDPA.BeginDate, "EndDate=" & targetDPA.EndDate)
                            Return False
                    End Select
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Copies hourly fuel-flow fields for uspID and one fuel type. Monitor-coded variants
        ''' derive their code from the source-of-data code: 0 gives Primary, 1 or 3 gives
        ''' Invalid45_DAHS, anything else gives Primary. For mass flow, source code 2 defers to the
        ''' volumetric code; for example, mass code 2 with volumetric code 3 stores Invalid45_DAHS.
        ''' </summary>
        Private Function LoadHFFDIntoDPA(ByVal orisCode As Integer, ByVal uspID As String, ByVal historyParam As HistoryLoadableHourlyParameter, ByVal fuelCode As String, ByVal targetDPA As IDPANumeric) As Boolean
            ' The fuel code string is converted once, before the loop. Each record's fuel code is
            ' compared against that result.
            Dim xmlFuelCode As HourlyFuelFlowFuelCodeType = FuelCodes.StringToHourlyFuelFlowFuelCodeType(fuelCode)
            For Each hourlyOperatingDatum In EmissionsData.HourlyOperatingData
                'see if we need to pull other data
                If hourlyOperatingDatum.UnitStackPipeID_ = uspID Then
                    For Each hourlyFuelFlowDatum In hourlyOperatingDatum.HourlyFuelFlowData
                        'If they want a particular fuel code data
                        If hourlyFuelFlowDatum.FuelCode = xmlFuelCode Then
                            Select Case historyParam
                                Case HistoryLoadableHourlyParameter.Gas_FlowRateWithMC
                                    Dim termiteMC As New TermiteDecimalMC(hourlyFuelFlowDatum.VolumetricFlowRate_)
                                    Select Case hourlyFuelFlowDatum.SourceOfDataVolumetricCode
                                        Case SODVolumetricCodeType.Item0
                                            termiteMC.MC = MCFunctions.MCEnum.Primary
                                        Case SODVolumetricCodeType.Item1, SODVolumetricCodeType.Item3
                                            termiteMC.MC = MCFunctions.MCEnum.Invalid45_DAHS
                                        Case Else
                                            termiteMC.MC = MCFunctions.MCEnum.Primary
                                    End Select
                                    targetDPA.SetValue(hourlyOperatingDatum.DateHour_, termiteMC)
                                Case HistoryLoadableHourlyParameter.Oil_MassFlowRateWithMC
                                    Dim termiteMC As New TermiteDecimalMC(hourlyFuelFlowDatum.MassFlowRate_)
                                    Select Case hourlyFuelFlowDatum.SourceOfDataMassCode
                                        Case SODMassCodeType.Item0
                                            termiteMC.MC = MCFunctions.MCEnum.Primary
                                        Case SODMassCodeType.Item1, SODMassCodeType.Item3
                                            termiteMC.MC = MCFunctions.MCEnum.Invalid45_DAHS
                                        Case SODMassCodeType.Item2
                                            Select Case hourlyFuelFlowDatum.SourceOfDataVolumetricCode
                                                Case SODVolumetricCodeType.Item0
                                                    termiteMC.MC = MCFunctions.MCEnum.Primary
                                                Case SODVolumetricCodeType.Item1, SODVolumetricCodeType.Item3
                                                    termiteMC.MC = MCFunctions.MCEnum.Invalid45_DAHS
                                                Case Else
                                                    termiteMC.MC = MCFunctions.MCEnum.Primary
                                            End Select
                                        Case Else
                                            termiteMC.MC = MCFunctions.MCEnum.Primary
                                    End Select
                                    targetDPA.SetValue(hourlyOperatingDatum.DateHour_, termiteMC)
                                Case HistoryLoadableHourlyParameter.Oil_VolFlowRateWithMC
                                    Dim termiteMC As New TermiteDecimalMC(hourlyFuelFlowDatum.VolumetricFlowRate_)
                                    Select Case hourlyFuelFlowDatum.SourceOfDataVolumetricCode
                                        Case SODVolumetricCodeType.Item0
                                            termiteMC.MC = MCFunctions.MCEnum.Primary
                                        Case SODVolumetricCodeType.Item1, SODVolumetricCodeType.Item3
                                            termiteMC.MC = MCFunctions.MCEnum.Invalid45_DAHS
                                        Case Else
                                            termiteMC.MC = MCFunctions.MCEnum.Primary
                                    End Select
                                    targetDPA.SetValue(hourlyOperatingDatum.DateHour_, termiteMC)
                                Case HistoryLoadableHourlyParameter.Oil_VolFlowRate, HistoryLoadableHourlyParameter.Gas_FlowRate
                                    targetDPA.SetValue(hourlyOperatingDatum.DateHour_, hourlyFuelFlowDatum.VolumetricFlowRate_)
                                Case HistoryLoadableHourlyParameter.Oil_VolFlowRateCode, HistoryLoadableHourlyParameter.Gas_FlowRateCode
                                    ' Source-of-data codes are stored as the enum's underlying
                                    ' integer.
                                    targetDPA.SetValue(hourlyOperatingDatum.DateHour_, CType(hourlyFuelFlowDatum.SourceOfDataVolumetricCode, Integer))
                                Case HistoryLoadableHourlyParameter.Oil_MassFlowRate
                                    targetDPA.SetValue(hourlyOperatingDatum.DateHour_, hourlyFuelFlowDatum.MassFlowRate_)
                                Case HistoryLoadableHourlyParameter.Oil_MassFlowRateCode
                                    targetDPA.SetValue(hourlyOperatingDatum.DateHour_, CType(hourlyFuelFlowDatum.SourceOfDataMassCode, Integer))
                                Case HistoryLoadableHourlyParameter.Oil_Time, HistoryLoadableHourlyParameter.Gas_Time
                                    targetDPA.SetValue(hourlyOperatingDatum.DateHour_, hourlyFuelFlowDatum.FuelUsageTime_)
                                Case Else
                                    MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BOD-0059", String.Format("Can't load HourlyFuelFlowData from official data file."), "Param=" & historyParam.ToString, "Key=" & targetDPA.Key, "BeginDate=" & targetDPA.BeginDate, "EndDate=" & targetDPA.EndDate)
                                    Return False
                            End Select
                        End If
                    Next
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Heat input per fuel comes from the HI parameter row nested under each fuel-flow row;
        ''' other parameter rows are ignored. An unsupported parameter is rejected only once a
        ''' nested parameter row is reached.
        ''' </summary>
        Private Function LoadHPFFDIntoDPA(ByVal orisCode As Integer, ByVal uspID As String, ByVal historyParam As HistoryLoadableHourlyParameter, ByVal fuelCode As String, ByVal targetDPA As IDPANumeric) As Boolean
            Dim xmlFuelCode As HourlyFuelFlowFuelCodeType = FuelCodes.StringToHourlyFuelFlowFuelCodeType(fuelCode)

            For Each hourlyOperatingDatum In EmissionsData.HourlyOperatingData
                'see if we need to pull other data
                If hourlyOperatingDatum.UnitStackPipeID_ = uspID Then
                    For Each hourlyFuelFlowDatum In hourlyOperatingDatum.HourlyFuelFlowData
                        'If they want a particular fuel code data
                        If hourlyFuelFlowDatum.FuelCode = xmlFuelCode Then
                            For Each fuelFlowParameterDatum In hourlyFuelFlowDatum.HourlyParameterFuelFlowData

                                Select Case historyParam
                                    Case HistoryLoadableHourlyParameter.Oil_HIRate, HistoryLoadableHourlyParameter.Gas_HIRate
                                        If fuelFlowParameterDatum.ParameterCode = HourlyParameterFuelFlowParameterCodeType.HI Then
                                            targetDPA.SetValue(hourlyOperatingDatum.DateHour_, fuelFlowParameterDatum.ParameterValueForFuel)
                                        End If
                                    Case Else
                                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BOD-0060", String.Format("Can't load HourlyFuelFlowData from official data file."), "Param=" & historyParam.ToString, "Key=" & targetDPA.Key, "BeginDate=" & targetDPA.BeginDate, "EndDate=" & targetDPA.EndDate)
                                        Return False
                                End Select
                            Next
                        End If
                    Next
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Reads monitor hourly values into a monitor-coded array, only for hours with
        ''' OperatingTime_ above 0; non-operating hours keep the array defaults. Every operating
        ''' hour is written, even with no matching row. Such an hour gets a null value with code
        ''' SubstitutedData_NONUMC.
        ''' </summary>
        Private Function LoadMHVIntoDPA(ByVal orisCode As Integer, ByVal uspID As String, ByVal historyParam As HistoryLoadableHourlyParameter, ByVal targetDPA As IDPANumeric) As Boolean
            Dim monitorParamCode As MonitorHourlyParameterCodeType
            ' Item means an unspecified moisture basis. For O2 it is accepted alongside the
            ' required D or W basis.
            Dim mHVMoistureBasis As MoistureBasisType = MoistureBasisType.Item
            Dim needsMoistureBasis As Boolean = False

            Select Case historyParam
                Case HistoryLoadableHourlyParameter.CO2_ValueWithMC
                    monitorParamCode = MonitorHourlyParameterCodeType.CO2C
                Case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC, HistoryLoadableHourlyParameter.Flow_ValueRawWithMC
                    monitorParamCode = MonitorHourlyParameterCodeType.FLOW
                Case HistoryLoadableHourlyParameter.Moisture_ValueWithMC
                    monitorParamCode = MonitorHourlyParameterCodeType.H2O
                Case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC, HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC
                    monitorParamCode = MonitorHourlyParameterCodeType.NOXC
                Case HistoryLoadableHourlyParameter.O2Dry_ValueWithMC
                    monitorParamCode = MonitorHourlyParameterCodeType.O2C
                    needsMoistureBasis = True
                    mHVMoistureBasis = MoistureBasisType.D 'D (Dry)
                Case HistoryLoadableHourlyParameter.O2Wet_ValueWithMC
                    monitorParamCode = MonitorHourlyParameterCodeType.O2C
                    needsMoistureBasis = True
                    mHVMoistureBasis = MoistureBasisType.W 'W (Wet)
                Case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC, HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC
                    monitorParamCode = MonitorHourlyParameterCodeType.SO2C
                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BOD-0062", String.Format("Can't load MonitorHourlyValueData from official data file."), "Param=" & historyParam.ToString, "Key=" & targetDPA.Key, "BeginDate=" & targetDPA.BeginDate, "EndDate=" & targetDPA.EndDate)
                    Return False
            End Select
            For Each hourlyOperatingDatum In EmissionsData.HourlyOperatingData
                If hourlyOperatingDatum.UnitStackPipeID_ = uspID AndAlso hourlyOperatingDatum.OperatingTime_ > 0 Then
                    Dim setVal As Nullable(Of Decimal) = Nothing
                    Dim setMC As MCFunctions.MCEnum = MCFunctions.MCEnum.SubstitutedData_NONUMC
                    For Each monitorHourlyValueDatum In hourlyOperatingDatum.MonitorHourlyValueData
                        If monitorHourlyValueDatum.ParameterCode = monitorParamCode Then
                            ' When several rows qualify in one hour, the last one sets both value
                            ' and code.
                            If Not needsMoistureBasis OrElse monitorHourlyValueDatum.MoistureBasis = mHVMoistureBasis OrElse monitorHourlyValueDatum.MoistureBasis = MoistureBasisType.Item Then
                                setMC = MODCFunctions.ConvertMODCToMC(monitorHourlyValueDatum.MODCCode)

                                Select Case historyParam
                                    Case HistoryLoadableHourlyParameter.CO2_ValueWithMC, HistoryLoadableHourlyParameter.Moisture_ValueWithMC, HistoryLoadableHourlyParameter.O2Dry_ValueWithMC, HistoryLoadableHourlyParameter.O2Wet_ValueWithMC
                                        ' CO2, moisture and O2 use the unadjusted value. SO2, NOx
                                        ' and flow choose adjusted or raw according to the
                                        ' parameter.
                                        setVal = monitorHourlyValueDatum.UnadjustedHourlyValue_
                                    Case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC, HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC, HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC
                                        setVal = monitorHourlyValueDatum.AdjustedHourlyValue_
                                    Case HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC, HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC, HistoryLoadableHourlyParameter.Flow_ValueRawWithMC
                                        setVal = monitorHourlyValueDatum.UnadjustedHourlyValue_
                                        ' Substituted raw values are given SubstitutedData_NONUMC,
                                        ' the same code that marks "no row found" in the check
                                        ' below.
                                        If MCFunctions.IsMonitorCodeSubstitutedData(setMC) Then setMC = MCFunctions.MCEnum.SubstitutedData_NONUMC
                                    Case Else
                                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BOD-0063", String.Format("Can't load MonitorHourlyData from official data file."), "Param=" & historyParam.ToString, "Key=" & targetDPA.Key, "BeginDate=" & targetDPA.BeginDate, "EndDate=" & targetDPA.EndDate)
                                        Return False
                                End Select

                            End If
                        End If
                    Next
                    ' Example: an hour of raw SO2 whose monitor row is substituted, or that has no
                    ' SO2 monitor row, but does have an SO2R derived row. Its code becomes
                    ' Unavailable_CEMNotRequired while its value stays as set.
                    If setMC = MCFunctions.MCEnum.SubstitutedData_NONUMC Then
                        If (historyParam = HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC OrElse historyParam = HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC) Then
                            For Each derivedHourlyValueDatum In hourlyOperatingDatum.DerivedHourlyValueData
                                If derivedHourlyValueDatum.ParameterCode = DerivedHourlyParameterCodeType.SO2R Then
                                    setMC = MCFunctions.MCEnum.Unavailable_CEMNotRequired
                                End If
                            Next
                        End If
                    End If
                    targetDPA.SetVMC(hourlyOperatingDatum.DateHour_, New TermiteDecimalMC(setVal, setMC))
                End If
            Next

            Return True
        End Function
        ''' <summary>
        ''' Collects the MODC of the last qualifying monitor row in each operating hour, skipping
        ''' LMEI codes. Hours with no qualifying row get Nothing.
        ''' </summary>
        Private Function LoadMHVMODCIntoDPA(ByVal orisCode As Integer, ByVal uspID As String, ByVal historyParam As HistoryLoadableHourlyParameter, ByVal targetDPA As IDPA) As Boolean
            Dim monitorParamCode As MonitorHourlyParameterCodeType
            Dim mHVMoistureBasis As MoistureBasisType = MoistureBasisType.Item
            Dim needsMoistureBasis As Boolean = False

            Select Case historyParam
                Case HistoryLoadableHourlyParameter.CO2_MODC
                    monitorParamCode = MonitorHourlyParameterCodeType.CO2C
                Case HistoryLoadableHourlyParameter.NOxppm_MODC
                    monitorParamCode = MonitorHourlyParameterCodeType.NOXC
                Case HistoryLoadableHourlyParameter.O2Dry_MODC
                    monitorParamCode = MonitorHourlyParameterCodeType.O2C
                    needsMoistureBasis = True
                    mHVMoistureBasis = MoistureBasisType.D 'D (Dry)
                Case HistoryLoadableHourlyParameter.O2Wet_MODC
                    monitorParamCode = MonitorHourlyParameterCodeType.O2C
                    needsMoistureBasis = True
                    mHVMoistureBasis = MoistureBasisType.W 'W (Wet)
                Case HistoryLoadableHourlyParameter.SO2ppm_MODC
                    monitorParamCode = MonitorHourlyParameterCodeType.SO2C
                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BOD-0122", String.Format("Can't load MonitorHourlyValueData from official data file."), "Param=" & historyParam.ToString, "Key=" & targetDPA.Key, "BeginDate=" & targetDPA.BeginDate, "EndDate=" & targetDPA.EndDate)
                    Return False
            End Select
            For Each hourlyOperatingDatum In EmissionsData.HourlyOperatingData
                If hourlyOperatingDatum.UnitStackPipeID_ = uspID AndAlso hourlyOperatingDatum.OperatingTime_ > 0 Then

                    Dim theMODC As MODCFunctions.MODCEnum
                    Dim setMODC As Nullable(Of MODCFunctions.MODCEnum) = Nothing

                    For Each monitorHourlyValueDatum In hourlyOperatingDatum.MonitorHourlyValueData
                        If monitorHourlyValueDatum.ParameterCode = monitorParamCode Then
                            If Not needsMoistureBasis OrElse monitorHourlyValueDatum.MoistureBasis = mHVMoistureBasis OrElse monitorHourlyValueDatum.MoistureBasis = MoistureBasisType.Item Then
                                theMODC = monitorHourlyValueDatum.MODCCode
                                ' A non-LMEI code followed by an LMEI code in the same hour keeps
                                ' the first code. An hour holding only LMEI codes stores Nothing.
                                If theMODC <> MODCFunctions.MODCEnum.LMEI AndAlso theMODC <> MODCFunctions.MODCEnum.LMEI_III Then setMODC = theMODC
                            End If
                        End If
                    Next

                    targetDPA.SetValue(hourlyOperatingDatum.DateHour_, setMODC)
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Writes the adjusted derived value and its converted code for every derived row with the
        ''' chosen code. Hours without such a row are left untouched, which lets this pass sit on
        ''' top of LoadMHVIntoDPA for CO2 and moisture. Operating time is not checked.
        ''' </summary>
        Private Function LoadDHVIntoDPA(ByVal orisCode As Integer, ByVal uspID As String, ByVal historyParam As HistoryLoadableHourlyParameter, ByVal targetDPA As IDPANumeric) As Boolean
            Dim derivedParamCode As DerivedHourlyParameterCodeType
            Select Case historyParam
                Case HistoryLoadableHourlyParameter.CO2_ValueWithMC
                    derivedParamCode = DerivedHourlyParameterCodeType.CO2C
                Case HistoryLoadableHourlyParameter.Moisture_ValueWithMC
                    derivedParamCode = DerivedHourlyParameterCodeType.H2O
                Case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC
                    derivedParamCode = DerivedHourlyParameterCodeType.NOXR
                Case HistoryLoadableHourlyParameter.Unit_HIRate
                    derivedParamCode = DerivedHourlyParameterCodeType.HI
                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BOD-0065", String.Format("Can't load DerivedHourlyValueData from official data file."), "Param=" & historyParam.ToString, "Key=" & targetDPA.Key, "BeginDate=" & targetDPA.BeginDate, "EndDate=" & targetDPA.EndDate)
                    Return False
            End Select

            For Each hourlyOperatingDatum In EmissionsData.HourlyOperatingData
                If hourlyOperatingDatum.UnitStackPipeID_ = uspID Then
                    For Each derivedHourlyValueDatum In hourlyOperatingDatum.DerivedHourlyValueData
                        If derivedHourlyValueDatum.ParameterCode = derivedParamCode Then
                            Dim setVal As Nullable(Of Decimal) = derivedHourlyValueDatum.AdjustedHourlyValue_
                            Dim setMC As MCFunctions.MCEnum = MODCFunctions.ConvertMODCToMC(derivedHourlyValueDatum.MODCCode)
                            targetDPA.SetVMC(hourlyOperatingDatum.DateHour_, New TermiteDecimalMC(setVal, setMC))
                        End If
                    Next
                End If
            Next
            Return True
        End Function
        ''' <summary>
        ''' Text overload used for NOxRate_MID. It stores the NOXR row's monitoring system ID per
        ''' hour, and the last row wins.
        ''' </summary>
        Private Function LoadDHVIntoDPA(ByVal orisCode As Integer, ByVal uspID As String, ByVal historyParam As HistoryLoadableHourlyParameter, ByVal targetDPA As DPA(Of String)) As Boolean
            Dim derivedParamCode As DerivedHourlyParameterCodeType
            Select Case historyParam
                Case HistoryLoadableHourlyParameter.NOxRate_MID
                    derivedParamCode = DerivedHourlyParameterCodeType.NOXR
                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BOD-0145", String.Format("Can't load DerivedHourlyValueData from official data file."), "Param=" & historyParam.ToString, "Key=" & targetDPA.Key, "BeginDate=" & targetDPA.BeginDate, "EndDate=" & targetDPA.EndDate)
                    Return False
            End Select

            For Each hourlyOperatingDatum In EmissionsData.HourlyOperatingData
                If hourlyOperatingDatum.UnitStackPipeID_ = uspID Then
                    For Each derivedHourlyValueDatum In hourlyOperatingDatum.DerivedHourlyValueData
                        If derivedHourlyValueDatum.ParameterCode = derivedParamCode Then
                            Dim setVal As String = derivedHourlyValueDatum.MonitoringSystemID
                            targetDPA.SetValue(hourlyOperatingDatum.DateHour_, setVal)
                        End If
                    Next
                End If
            Next
            Return True
        End Function
        ''' <summary>
        ''' Unlike the other derived loaders, this writes every hour that has an operating record
        ''' for uspID. It stores the first matching MATS row's unadjusted value and code, or a null
        ''' value with SubstitutedData_NONUMC when there is no such row.
        ''' </summary>
        Private Function LoadMATSDHVIntoDPA(ByVal orisCode As Integer, ByVal uspID As String, ByVal historyParam As HistoryLoadableHourlyParameter, ByVal targetDPA As IDPANumeric) As Boolean
            Dim derivedParamCode As MATSDerivedHourlyParameterCodeType
            Select Case historyParam
                Case HistoryLoadableHourlyParameter.SO2MATSlbmmBtu_ValueRawWithMC
                    derivedParamCode = MATSDerivedHourlyParameterCodeType.SO2RH
                Case HistoryLoadableHourlyParameter.SO2MATSlbMW_ValueRawWithMC
                    derivedParamCode = MATSDerivedHourlyParameterCodeType.SO2RE
                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BOD-0138", String.Format("Can't load MATSDerivedHourlyValue data from official data file."), "Param=" & historyParam.ToString, "Key=" & targetDPA.Key, "BeginDate=" & targetDPA.BeginDate, "EndDate=" & targetDPA.EndDate)
                    Return False
            End Select

            For Each hourlyOperatingDatum In EmissionsData.HourlyOperatingData
                If hourlyOperatingDatum.UnitStackPipeID_ = uspID Then
                    Dim setVal As Nullable(Of Decimal) = Nothing
                    Dim setMC As MCFunctions.MCEnum = MCFunctions.MCEnum.SubstitutedData_NONUMC
                    For Each MATSDerivedHourlyValueDatum In hourlyOperatingDatum.MATSDerivedHourlyValueData
                        If MATSDerivedHourlyValueDatum.ParameterCode = derivedParamCode Then
                            setVal = MATSDerivedHourlyValueDatum.UnadjustedHourlyValue_
                            setMC = MODCFunctions.ConvertMODCToMC(MATSDerivedHourlyValueDatum.MODCCode)
                            Exit For
                        End If
                    Next
                    targetDPA.SetVMC(hourlyOperatingDatum.DateHour_, New TermiteDecimalMC(setVal, setMC))
                End If
            Next
            Return True
        End Function

        '----------------------
        'SummaryData
        Public Function GetSummaryData(ByVal oris As Integer, ByVal uspID As String) As IDictionary(Of String, HistorySummaryData)
            ' Builds one HistorySummaryData per summary row of uspID, keyed by ORIS, ID, quarter
            ' start and parameter code. The oris argument goes into the key, not the parsed ORIS.
            ' Dictionary.Add throws ArgumentException if two rows give the same key.
            If Me.EmissionsData Is Nothing Then Return Nothing

            Dim returnValue As New Generic.Dictionary(Of String, HistorySummaryData)
            For Each summaryDatum In Me.EmissionsData.SummaryValueData
                If summaryDatum.UnitStackPipeID_ = uspID Then
                    ' EmissionsData is read again for every row. Each read counts one use and may
                    ' reload the file.
                    Dim summaryKey As String = HistorySummaryData.AssembleKey(oris, uspID, Me.EmissionsData.FirstDateInQuarter_(), summaryDatum.ParameterCode)
                    Dim summaryData As New HistorySummaryData(summaryKey, summaryDatum.ParameterCode)
                    summaryData.AnnualTotal = summaryDatum.YearToDateTotal_
                    summaryData.OzoneSeasonTotal = summaryDatum.OzoneSeasonToDateTotal_
                    returnValue.Add(summaryKey, summaryData)
                End If
            Next
            Return returnValue
        End Function


        ''' <summary>
        ''' Returns every monthly record whose USPID equals uspID, in file order. An empty list
        ''' means there is none; Nothing means the file could not be loaded.
        ''' </summary>
        Public Function GetTTTTMonthlyData(ByVal oris As Integer, ByVal uspID As String) As IList(Of LantarelNSPS4TMonthlyData)
            If Me.EmissionsData Is Nothing Then Return Nothing

            Dim ret As New Generic.List(Of LantarelNSPS4TMonthlyData)
            For Each Monthly In Me.EmissionsData.LantarelNSPS4TMonthlyData
                If Monthly.USPID = uspID Then
                    ret.Add(Monthly)
                End If
            Next
            Return ret
        End Function

        Public Function GetTTTTQ4Data(ByVal oris As Integer, ByVal uspID As String) As NSPS4TFourthQuarterData
            If Me.EmissionsData Is Nothing Then Return Nothing

            Dim ret As NSPS4TFourthQuarterData = Nothing
            ' If several summary rows share the ID, the last one's fourth-quarter data is
            ' returned. The result is Nothing when none matches.
            For Each Q4Monthly In Me.EmissionsData.NSPS4TSummaryData
                If Q4Monthly.USPID = uspID Then
                    ret = Q4Monthly.NSPS4TFourthQuarterData
                End If
            Next
            Return ret
        End Function

    End Class
End Namespace
