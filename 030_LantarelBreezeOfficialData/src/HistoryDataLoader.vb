' Loads prior-period data for one unit, stack or pipe from the official-data history folder and
' reshapes it for callers. Each public loading method finds the history emission file by ORIS
' code, unit-stack-pipe ID and a date. From that file it pulls summary totals, monthly or
' fourth-quarter records, or hourly arrays. Hourly loads that span several quarters are split into
' per-quarter ranges. Each quarter's file section is copied into one full-range array that was
' pre-filled with a default, so hours with no file keep that default. LoadHourlyDataStackSpecific
' reads no files: it splits NOx rate hours into main-stack and primary-bypass values, using arrays
' the caller already loaded and the monitoring plan.
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MCFunctions
Imports Lantarel.Breeze.General.MODCFunctions
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.XmlMonPlan

Namespace Lantarel.Breeze.OfficialData


    Public Class HistoryDataLoader

#Region "Declarations"

        ''' <summary>
        ''' The single folder object every load goes through, via Folder; it is assigned only in the
        ''' constructor, so every call on one instance reads the same official data folder.
        ''' </summary>
        Private mHistoryFolder As HistoryFolder

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The loader is tied to one official data folder path for its whole life; to read a
        ''' different folder, create a new loader.
        ''' </summary>
        Public Sub New(ByVal officialDataFolder As String)

            Me.mHistoryFolder = New HistoryFolder(officialDataFolder)

        End Sub

#End Region

#Region "Public methods and properties"

        Public ReadOnly Property Folder() As HistoryFolder
            Get
                Return Me.mHistoryFolder
            End Get
        End Property


        ''' <summary>
        ''' Returns a dictionary of history summary values.
        ''' </summary>
        ''' <param name="oris">ORIS Code.</param>
        ''' <param name="uspID">Unique stack pipe ID.</param>
        ''' <param name="anyDateInQtr">A date contained within the quarter of interest.</param>
        ''' <returns>Dictionary of history summary values.</returns>
        ''' <remarks></remarks>
        Public Function LoadSummaryData _
         (ByVal oris As Integer, ByVal uspID As String, ByVal anyDateInQtr As Date) _
         As IDictionary(Of String, HistorySummaryData)

            'create the dictionary
            Dim histbyKey As New Dictionary(Of String, HistorySummaryData) '2011-06-30

            ' The file lookup uses the quarter containing anyDateInQtr. When it yields Nothing,
            ' the method returns the empty dictionary rather than Nothing, so callers can iterate
            ' the result without a null check.
            Dim myEmissionsFile = Me.Folder.EmissionFiles.Item(oris, uspID, anyDateInQtr)

            If myEmissionsFile IsNot Nothing Then
                ' Each source record is rebuilt, not reused. Its key is reassembled from the
                ' caller's ORIS, uspID, date and the record's parameter, and only Parameter,
                ' AnnualTotal and OzoneSeasonTotal carry over into the new object.
                For Each srcData As HistorySummaryData In myEmissionsFile.GetSummaryData(oris, uspID).Values
                    Dim k As String = HistorySummaryData.AssembleKey _
                     (oris, uspID, anyDateInQtr, srcData.Parameter)
                    'now, create our summary data.
                    Dim summaryData As New HistorySummaryData(k, srcData.Parameter)
                    summaryData.AnnualTotal = srcData.AnnualTotal
                    summaryData.OzoneSeasonTotal = srcData.OzoneSeasonTotal

                    ' Dictionary.Add throws ArgumentException if two source records produce the
                    ' same key, which happens when the file's summary data has the same parameter
                    ' twice for this location.
                    histbyKey.Add(k, summaryData)
                Next
            End If

            Return histbyKey

        End Function

        ''' <summary>
        ''' Returns monthly data for VOCmass for applicable bypassed hours (these hours were not included in the hourly file).
        ''' </summary>
        ''' <param name="oris"></param>
        ''' <param name="uspID"></param>
        ''' <param name="anyDateInQtr"></param>
        ''' <returns>A list of monthly data structures.</returns>
        ''' <remarks></remarks>
        Public Function LoadTTTTMonthlyData(ByVal oris As Integer, _
                                            ByVal uspID As String, _
                                            ByVal anyDateInQtr As Date) _
                                            As IList(Of LantarelNSPS4TMonthlyData)

            ' Unlike LoadSummaryData, this returns Nothing rather than an empty list when no
            ' history file exists for the quarter, so callers must test for Nothing before using
            ' the list.
            Dim historiesList As IList(Of LantarelNSPS4TMonthlyData)
            Dim myEmissionsFile = Me.Folder.EmissionFiles.Item(oris, uspID, anyDateInQtr)

            If myEmissionsFile IsNot Nothing Then
                historiesList = myEmissionsFile.GetTTTTMonthlyData(oris, uspID)
            Else
                historiesList = Nothing
            End If

            Return historiesList

        End Function

        ''' <summary>
        ''' Return the Q4 cumulative data from the history for QA certification. This is the Q4 monthly values
        ''' from the emissions report.
        ''' </summary>
        ''' <param name="oris"></param>
        ''' <param name="uspID"></param>
        ''' <param name="anyDateInQtr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function LoadTTTTQ4Data(ByVal oris As Integer, _
                                       ByVal uspID As String, _
                                       ByVal anyDateInQtr As Date) _
                                       As NSPS4TFourthQuarterData

            ' Follows the same lookup as LoadTTTTMonthlyData and likewise returns Nothing when the
            ' quarter has no history file.
            Dim historiesData As NSPS4TFourthQuarterData
            Dim myEmissionsFile = Me.Folder.EmissionFiles.Item(oris, uspID, anyDateInQtr)

            If myEmissionsFile IsNot Nothing Then
                historiesData = myEmissionsFile.GetTTTTQ4Data(oris, uspID)

            Else
                historiesData = Nothing
            End If

            Return historiesData

        End Function

        ''' <summary>
        ''' One slice of an hourly request. FirstDateInQuarter selects which quarter's history file
        ''' to open, while RangeBegin and RangeEnd bound the part of the request that falls inside
        ''' that quarter.
        ''' </summary>
        Private Class OneQuarter

            Public FirstDateInQuarter As Date
            Public RangeBegin As Date
            Public RangeEnd As Date

            Public Sub New(ByVal firstDateInQuarter As Date, _
                ByVal rangeBegin As Date, ByVal rangeEnd As Date)

                Me.FirstDateInQuarter = firstDateInQuarter
                Me.RangeBegin = rangeBegin
                Me.RangeEnd = rangeEnd

            End Sub

        End Class

        Public Function LoadHourlyData( _
         ByVal oris As Integer, ByVal uspID As String, ByVal beginDate As Date, _
         ByVal endDate As Date, ByVal keyForDPA As String, ByVal useMCs As Boolean, _
         ByVal historyParam As HistoryLoadableHourlyParameter, Optional ByVal gasoilFuelCode As String = Nothing) _
         As IDPA

            Dim dpaToBeReturned As IDPA
            ' Number of hourly slots, counting both ends. For example, 2020-01-01 00:00 to
            ' 2020-01-01 23:00 gives a DateDiff of 23 hours, plus 1, so 24 slots. The week
            ' arguments have no effect on an hour interval.
            Dim capacity As Integer = CType(DateDiff(DateInterval.Hour, beginDate, endDate, _
             FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), Integer) + 1

            'First: determine which quarter(s) we will need to access.

            Dim quartersList As List(Of OneQuarter) = _
             Me.DetermineQuartersInDateRange(beginDate, endDate)

            ' These two NOx rate parameters are derived by LoadHourlyDataStackSpecific from
            ' already loaded arrays. Here they only raise a warning and get an all-null array
            ' sized to the range, with no file read.
            If historyParam = HistoryLoadableHourlyParameter.NOxRate_MainStack_ValueAdjWithMC OrElse _
                    historyParam = HistoryLoadableHourlyParameter.NOxRate_PrimaryBypass_ValueAdjWithMC Then

                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BOD-0141", _
                 "This routine cannot be called for the specified parameter.", _
                 "Key=" & keyForDPA, _
                 "FirstDate=" & CStr(beginDate), _
                 "LastDate=" & CStr(endDate))

                Dim dpaNOxRate As New DPANumeric(Of TermiteDecimal)("[BOD-0142]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                dpaNOxRate.SetAllValues(TermiteDecimal.Null, False)
                dpaToBeReturned = dpaNOxRate

            Else

                ' Each branch creates an array of a different element type and fills it with the
                ' value meaning no history. Unit values get zero, measured values get null marked
                ' DataPartiallyAvailable, and MODC and code values get Nothing. Every hour whose
                ' quarter has no file keeps that default.
                Select Case historyParam

                    Case HistoryLoadableHourlyParameter.Unit_HIRate,
                            HistoryLoadableHourlyParameter.Unit_Load,
                            HistoryLoadableHourlyParameter.Unit_LoadBin,
                            HistoryLoadableHourlyParameter.Unit_CommonStackLoadBin,
                            HistoryLoadableHourlyParameter.Unit_Time

                        Dim dpaUnitOpTime As New DPANumeric(Of TermiteDecimal)("[BOD-0028]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                        ' Zero is the fill here, so hours in quarters without a history file read
                        ' as a unit that did not operate.
                        dpaUnitOpTime.SetAllValues(0D, False)

                        'Now start loading each of the requested quarters.
                        For Each q As OneQuarter In quartersList
                            ' Files are found by the first date of each quarter, one file per
                            ' quarter. The loop visits quarters in date order as built by
                            ' DetermineQuartersInDateRange.
                            Dim historyFile As HistoryEmissionFile = Me.Folder.EmissionFiles(oris, uspID, q.FirstDateInQuarter)

                            If historyFile IsNot Nothing Then
                                ' DirectCast throws InvalidCastException if the file returns an
                                ' array of any other element type for this parameter.
                                Dim sectionDPAUnitOpTime As _
                                 DPANumeric(Of TermiteDecimal) = DirectCast(historyFile.GetHourlyData(oris, uspID, _
                                 q.RangeBegin, q.RangeEnd, "BOD-0029", useMCs, historyParam), DPANumeric(Of TermiteDecimal))
                                ' Merges this quarter's section into the full-range array, so
                                ' after the loop it holds data from every quarter whose file
                                ' exists, over the defaults.
                                dpaUnitOpTime.CopyFrom(sectionDPAUnitOpTime)

                            End If
                        Next

                        dpaToBeReturned = dpaUnitOpTime

                    Case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC,
                            HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC,
                            HistoryLoadableHourlyParameter.SO2MATSlbmmBtu_ValueRawWithMC,
                            HistoryLoadableHourlyParameter.SO2MATSlbMW_ValueRawWithMC,
                            HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC,
                            HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC,
                            HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC,
                            HistoryLoadableHourlyParameter.CO2_ValueWithMC,
                            HistoryLoadableHourlyParameter.PMconc_ValueWithMC,
                            HistoryLoadableHourlyParameter.O2Dry_ValueWithMC,
                            HistoryLoadableHourlyParameter.O2Wet_ValueWithMC,
                            HistoryLoadableHourlyParameter.Moisture_ValueWithMC,
                            HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC,
                            HistoryLoadableHourlyParameter.Flow_ValueRawWithMC

                        Dim dpaMain As New DPANumeric(Of TermiteDecimalMC)("[BOD-0030]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                        ' A null value marked DataPartiallyAvailable is the default for measured
                        ' hourly values, so hours from quarters with no history file carry that
                        ' flag rather than a number.
                        dpaMain.SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCEnum.DataPartiallyAvailable), False)

                        'Now start loading each of the requested quarters.
                        For Each q As OneQuarter In quartersList
                            Dim historyFile As HistoryEmissionFile = Me.Folder.EmissionFiles(oris, uspID, q.FirstDateInQuarter)

                            If historyFile IsNot Nothing Then
                                Dim sectionDPAMain As _
                                 DPANumeric(Of TermiteDecimalMC) = _
                                 DirectCast(historyFile.GetHourlyData(oris, uspID, q.RangeBegin, q.RangeEnd, _
                                  "BOD-0031", useMCs, historyParam), DPANumeric(Of TermiteDecimalMC))
                                dpaMain.CopyFrom(sectionDPAMain)

                            End If
                        Next

                        dpaToBeReturned = dpaMain

                    Case HistoryLoadableHourlyParameter.NOxppm_MODC,
                            HistoryLoadableHourlyParameter.SO2ppm_MODC,
                            HistoryLoadableHourlyParameter.CO2_MODC,
                            HistoryLoadableHourlyParameter.PMconc_MODC,
                            HistoryLoadableHourlyParameter.O2Dry_MODC,
                            HistoryLoadableHourlyParameter.O2Wet_MODC

                        Dim dpaMODC As New DPA(Of MODCEnum?)("[BOD-0123]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                        ' MODC arrays hold nullable codes; Nothing marks an hour with no history
                        ' code.
                        dpaMODC.SetAllValues(Nothing, False)

                        'Now start loading each of the requested quarters.
                        For Each q As OneQuarter In quartersList
                            Dim historyFile As HistoryEmissionFile = Me.Folder.EmissionFiles(oris, uspID, q.FirstDateInQuarter)

                            If historyFile IsNot Nothing Then
                                Dim sectionDPA As _
                                 DPA(Of MODCEnum?) = DirectCast(historyFile.GetHourlyData(oris, uspID, _
                                  q.RangeBegin, q.RangeEnd, "BOD-0124", useMCs, historyParam), DPA(Of MODCEnum?))
                                dpaMODC.CopyFrom(sectionDPA)

                            End If
                        Next

                        dpaToBeReturned = dpaMODC

                    ' Fuel flow parameters are the only branch that passes gasoilFuelCode on to
                    ' the file, so the same parameter can be read for a given fuel.
                    Case HistoryLoadableHourlyParameter.Oil_MassFlowRate,
                            HistoryLoadableHourlyParameter.Oil_MassFlowRateCode,
                            HistoryLoadableHourlyParameter.Oil_MassFlowRateWithMC,
                            HistoryLoadableHourlyParameter.Oil_HIRate,
                            HistoryLoadableHourlyParameter.Oil_VolFlowRate,
                            HistoryLoadableHourlyParameter.Oil_VolFlowRateCode,
                            HistoryLoadableHourlyParameter.Oil_VolFlowRateWithMC,
                            HistoryLoadableHourlyParameter.Oil_Time,
                            HistoryLoadableHourlyParameter.Gas_FlowRate,
                            HistoryLoadableHourlyParameter.Gas_FlowRateCode,
                            HistoryLoadableHourlyParameter.Gas_FlowRateWithMC,
                            HistoryLoadableHourlyParameter.Gas_HIRate,
                            HistoryLoadableHourlyParameter.Gas_Time

                        Dim dpaFuelFlow As New DPANumeric(Of TermiteDecimalMC)("[BOD-0033]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                        dpaFuelFlow.SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCEnum.DataPartiallyAvailable), False)

                        'Now start loading each of the requested quarters.
                        For Each q As OneQuarter In quartersList
                            Dim historyFile As HistoryEmissionFile = Me.Folder.EmissionFiles(oris, uspID, q.FirstDateInQuarter)

                            If historyFile IsNot Nothing Then
                                Dim sectionDPAFuelFlow As _
                                 DPANumeric(Of TermiteDecimalMC) = DirectCast(historyFile.GetHourlyData(oris, uspID, _
                                  q.RangeBegin, q.RangeEnd, "BOD-0034", useMCs, historyParam, gasoilFuelCode), _
                                  DPANumeric(Of TermiteDecimalMC))
                                dpaFuelFlow.CopyFrom(sectionDPAFuelFlow)

                            End If
                        Next

                        dpaToBeReturned = dpaFuelFlow

                    Case HistoryLoadableHourlyParameter.SO2lbhr_FormulaID,
                            HistoryLoadableHourlyParameter.NOxRate_MID,
                            HistoryLoadableHourlyParameter.Unit_FuelCode,
                            HistoryLoadableHourlyParameter.Unit_MATSOpCode

                        Dim dpaFormulaID As New DPA(Of String)("[BOD-0036]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                        dpaFormulaID.SetAllValues(Nothing, False)

                        'Now start loading each of the requested quarters.
                        For Each q As OneQuarter In quartersList
                            Dim historyFile As HistoryEmissionFile = Me.Folder.EmissionFiles(oris, uspID, q.FirstDateInQuarter)

                            If historyFile IsNot Nothing Then
                                ' TryCast is used here instead of DirectCast, so a section of
                                ' another type becomes Nothing rather than an exception before it
                                ' reaches CopyFrom.
                                Dim sectionDPAFormulaID As _
                                 DPA(Of String) = TryCast(historyFile.GetHourlyData(oris, uspID, _
                                  q.RangeBegin, q.RangeEnd, "BOD-0098", useMCs, historyParam), DPA(Of String))
                                dpaFormulaID.CopyFrom(sectionDPAFormulaID)
                            End If
                        Next

                        dpaToBeReturned = dpaFormulaID

                    ' Units of measure are not read from history at all. A warning is raised and
                    ' an all-Nothing string array is returned for the whole range.
                    Case HistoryLoadableHourlyParameter.Oil_VolFlowRateUOM,
                            HistoryLoadableHourlyParameter.Oil_DensityUOM

                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Administrator, "BOD-0035", _
                         String.Format("BETA VERSION: {0} is not loading historical " & _
                          "data from official data files. {0} will assume the unit did not operate in " & _
                          "prior quarters. This will affect PMA (% availability) and any " & _
                          "substituted data. A future version will include this capability.", _
                          My.Application.Info.ProductName), _
                          "Key=" & keyForDPA, _
                          "FirstDate=" & CStr(beginDate), _
                          "LastDate=" & CStr(endDate))
                        Dim dpaOpst As New DPA(Of String)("[BOD-0036]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                        dpaOpst.SetAllValues(Nothing, False)

                        dpaToBeReturned = dpaOpst

                    ' Any parameter not listed above raises a warning and gets an all-null numeric
                    ' array, so callers always receive an array of the right length.
                    Case Else

                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BOD-0037", _
                         "Can't load historical data. PMA and substitute data may be incorrect.", _
                         "Key=" & keyForDPA, _
                         "FirstDate=" & CStr(beginDate), _
                         "LastDate=" & CStr(endDate))
                        Dim dpaNOxRate As New DPANumeric(Of TermiteDecimal)("[BOD-0038]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                        dpaNOxRate.SetAllValues(TermiteDecimal.Null, False)
                        dpaToBeReturned = dpaNOxRate

                End Select

            End If

            ' Every path above assigns dpaToBeReturned, and the array spans beginDate to endDate
            ' with capacity hourly slots whatever was found on disk.
            Return dpaToBeReturned

        End Function

        Public Function LoadHourlyDataStackSpecific _
                 (ByVal oris As Integer, ByVal uspID As String, ByVal keyForDPA As String, ByVal useMCs As Boolean, _
                  ByVal historyParam As HistoryLoadableHourlyParameter, ByVal mp As MonitoringPlan,
                  ByVal dpaUnitOpTime As IDPANumeric, ByVal dpaNOxRateValueAdjWithMC As IDPANumeric, ByVal dpaNOxRateMID As IDPA) _
                 As IDPA

            Dim dpaToBeReturned As IDPA
            ' The date range comes from the unit operating time array, and the loop below indexes
            ' all three input arrays by the same position. The caller must pass arrays that share
            ' that range and hour alignment.
            Dim beginDate As Date = dpaUnitOpTime.BeginDate
            Dim endDate As Date = dpaUnitOpTime.EndDate
            Dim capacity As Integer = CType(DateDiff(DateInterval.Hour, beginDate, endDate, _
             FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), Integer) + 1

            'First: determine which quarter(s) we will need to access.

            '2016-05-23 required for reporting of multiple stack pipes.
            Dim quartersList As List(Of OneQuarter) = Me.DetermineQuartersInDateRange(beginDate, endDate)

            ' Without a monitoring plan, no hour can be classified as main or bypass. An
            ' empty-string array is returned for any parameter, even the numeric ones.
            If mp Is Nothing Then
                'this is an error condition

                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BOD-0000", _
                    "Can't load historical data. Monitor plan not provided.", _
                    "Key=" & keyForDPA, _
                    "FirstDate=" & CStr(beginDate), _
                    "LastDate=" & CStr(endDate))
                Dim dpaString As New DPA(Of String)("[BOD-0000]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                dpaString.SetAllValues(String.Empty, False)
                dpaToBeReturned = dpaString
            Else
                Dim dpaPrior As IDPA
                Select Case historyParam

                    ' Both NOx rate outputs start as null marked DataPartiallyAvailable. Only
                    ' operating hours that have a MID get overwritten below.
                    Case HistoryLoadableHourlyParameter.NOxRate_MainStack_ValueAdjWithMC,
                            HistoryLoadableHourlyParameter.NOxRate_PrimaryBypass_ValueAdjWithMC

                        dpaPrior = New DPANumeric(Of TermiteDecimalMC)("[BOD-0000]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                        dpaPrior.SetAllValues(New TermiteDecimalMC(TermiteDecimal.Null, MCEnum.DataPartiallyAvailable), False)

                    Case HistoryLoadableHourlyParameter.NOxRate_StackType

                        dpaPrior = New DPA(Of String)("[BOD-0000]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                        dpaPrior.SetAllValues(String.Empty, False)

                    ' Unrecognized parameters return early here, before the hourly loop.
                    Case Else

                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BOD-0000", _
                            "Can't load historical data. Unrecognized parameter.", _
                             "Key=" & keyForDPA, _
                             "FirstDate=" & CStr(beginDate), _
                             "LastDate=" & CStr(endDate))
                        Dim dpaNOxRate As New DPA(Of String)("[BOD-0000]", beginDate, capacity, TimeInterval.OneHour, keyForDPA)
                        dpaNOxRate.SetAllValues(String.Empty, False)
                        dpaToBeReturned = dpaNOxRate

                        Return dpaToBeReturned

                End Select

                ' Only hours with unit operating time above zero are classified. ValueOrZero makes
                ' a null operating time count as zero, so those hours also keep the default.
                For idx As Integer = 0 To dpaNOxRateMID.Count - 1
                    If dpaUnitOpTime.GetValue_Decimal(idx).ValueOrZero > 0D Then
                        Dim midForAnEmissionHour As String
                        ' A failure to read the MID for an operating hour is reported as an error
                        ' and then handled like a missing MID, so the loop continues with the next
                        ' hour.
                        Try
                            midForAnEmissionHour = CStr(dpaNOxRateMID.GetValue(idx))
                        Catch exMID As Exception
                            MessageRaising.RaiseMessage _
                             (SeverityLevel.Error, "BOD-0000", _
                               String.Format("Missing NOx emission rate MID for {0:yyyy/MM/dd HH:00}.", dpaNOxRateMID.TimestampForIndex(idx)), _
                               "Key=" & keyForDPA)
                            midForAnEmissionHour = String.Empty
                        End Try

                        ' An operating hour with no MID is marked UNMONBYP only in the stack type
                        ' output; both value outputs keep their null default for that hour.
                        If String.IsNullOrEmpty(midForAnEmissionHour) Then
                            Select Case historyParam

                                Case HistoryLoadableHourlyParameter.NOxRate_StackType
                                    dpaPrior.SetValue(idx, "UNMONBYP")
                            End Select

                        Else
                            Dim midForPrimaryBypass As String = String.Empty
                            ' Finds the primary bypass NOx monitoring system active at this hour's
                            ' timestamp. If there is none, midForPrimaryBypass stays empty, and
                            ' because the hour's MID is not empty the comparison below fails and
                            ' the hour counts as MAIN.
                            Dim msd As MonitoringSystemData = mp.FindUnitStackPipe_(uspID).FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, dpaNOxRateMID.TimestampForIndex(idx))

                            If msd IsNot Nothing Then
                                midForPrimaryBypass = msd.MID_()
                            End If

                            ' The comparison ignores case, so an hour reported with MID "a01"
                            ' matches a bypass system whose MID is "A01" and is treated as a
                            ' primary bypass hour.
                            If String.Compare(midForAnEmissionHour, midForPrimaryBypass, True) = 0 Then
                                ' the emission hour is in PRIBYP mode
                                '2016-02-24 In previous versions of the software, PRIBYP hours were loaded. This proved to be confusing
                                ' to the users. Starting with release 5.15, PRIBYP MP hours are treated as MAIN in the emissions file.
                                Select Case historyParam
                                    Case HistoryLoadableHourlyParameter.NOxRate_StackType
                                        ' In a primary bypass hour the reported NOx rate goes only
                                        ' to the bypass output and the main output stays null. The
                                        ' MAIN branch below does the reverse, so each classified
                                        ' hour's value lands in exactly one of the two arrays.
                                        dpaPrior.SetValue(idx, "PRIBYP")
                                    Case HistoryLoadableHourlyParameter.NOxRate_MainStack_ValueAdjWithMC
                                        dpaPrior.SetValue(idx, New TermiteDecimalMC(TermiteDecimal.Null, MCEnum.DataPartiallyAvailable))
                                    Case HistoryLoadableHourlyParameter.NOxRate_PrimaryBypass_ValueAdjWithMC
                                        dpaPrior.SetValue(idx, dpaNOxRateValueAdjWithMC.GetVMC_DecimalMC(idx))
                                End Select
                            Else
                                ' the emission hour is in MAIN mode
                                Select Case historyParam
                                    Case HistoryLoadableHourlyParameter.NOxRate_StackType
                                        ' Any operating hour whose MID differs from the bypass
                                        ' system's MID is counted as main stack, including MIDs of
                                        ' other systems.
                                        dpaPrior.SetValue(idx, "MAIN")
                                    Case HistoryLoadableHourlyParameter.NOxRate_MainStack_ValueAdjWithMC
                                        dpaPrior.SetValue(idx, dpaNOxRateValueAdjWithMC.GetVMC_DecimalMC(idx))
                                    Case HistoryLoadableHourlyParameter.NOxRate_PrimaryBypass_ValueAdjWithMC
                                        dpaPrior.SetValue(idx, New TermiteDecimalMC(TermiteDecimal.Null, MCEnum.DataPartiallyAvailable))
                                End Select
                            End If
                        End If
                    End If
                Next idx

                ' Hours skipped by the loop keep the values set when dpaPrior was created.
                dpaToBeReturned = dpaPrior

            End If

            Return dpaToBeReturned

        End Function

        ''' <summary>
        ''' Splits a date range into per-quarter slices. Example: 2020-02-15 00:00 to 2020-05-10
        ''' 12:00 gives a final quarter start of 2020-04-01. The first pass adds 2020-01-01 with a
        ''' range from 2020-02-15 to the last date-time of that quarter. The second pass adds
        ''' 2020-04-01 with a range from 2020-04-01 to 2020-05-10 12:00, cut at endDate. The next
        ''' start, 2020-07-01, is past 2020-04-01, so the loop ends with two slices.
        ''' </summary>
        Private Function DetermineQuartersInDateRange(ByVal beginDate As Date, ByVal endDate As Date) As List(Of OneQuarter)

            'Objective: return a list of the quarters that need be accessed to complete
            'the date range, including utility functions to assist in parsing the
            'data. We need to know the date of the first day of our report, the
            'date of the last day of our report, plus we need to know the beginning
            'and ending dates of each quarter involved.

            Dim quarterList As New List(Of OneQuarter)
            Dim nextBeginDate As Date = beginDate
            ' The loop stops once the next quarter start passes the quarter holding endDate, so
            ' the last slice is always the quarter containing endDate.
            Dim finalFirstDateInQuarter As Date = CalendarRoutines.GetFirstDateInQuarter(endDate)

            'Each time through the loop, we need to retrieve the first date in this quarter, the
            'last date-time in this quarter, adjust the last date-time in this quarter if necessary
            'at the end, then add 3 months to the date to come up with the beginning
            'date for the NEXT quarter.

            Do
                Dim firstDateInQuarter As Date = CalendarRoutines.GetFirstDateInQuarter(nextBeginDate)
                ' The quarter's end is cut back to endDate only when endDate falls inside it, so
                ' only the last slice can end early.
                Dim lastDateTimeInQuarter As Date = CalendarRoutines.GetLastDateTimeInQuarter(nextBeginDate)
                'adjust the last date-time of this quarter if necessary. 2010-06-04
                If endDate < lastDateTimeInQuarter Then
                    lastDateTimeInQuarter = endDate
                End If
                ' The slice starts at nextBeginDate, not the quarter start. The first slice keeps
                ' the caller's beginDate, while each later slice starts at its quarter's first
                ' date.
                Dim nextQuarter As New OneQuarter(firstDateInQuarter, nextBeginDate, lastDateTimeInQuarter)
                quarterList.Add(nextQuarter)
                ' Stepping from the quarter's first date, not from nextBeginDate, keeps later
                ' slices aligned to quarter starts even when the request began mid-quarter.
                nextBeginDate = firstDateInQuarter.AddMonths(3)
            Loop Until nextBeginDate > finalFirstDateInQuarter

            ' Because the check comes at the bottom of the loop, the list always has at least one
            ' slice, even when beginDate and endDate fall in the same quarter.
            Return quarterList

        End Function

#End Region

    End Class

End Namespace
