Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.OfficialData
Imports System.Linq.Enumerable

Namespace Lantarel.Breeze.QACertMain

    Public Class Main
        ''' <summary>
        ''' These fields are set once by the constructor. The parameterless constructor leaves
        ''' mLKUsage and mTestSummaryData as Nothing, and no property sets mLKUsage later.
        ''' </summary>
        Private mORIS As Integer
        Private mUSP As String = ""
        Private mFirstDateInQuarter As Date
        Private mLKUsage As List(Of ILKAnalyzerUsagePeriod) = Nothing
        Private mMonitoringPlan As MonitoringPlan = Nothing
        Private mRawHourlyData As DPADictionary = Nothing
        Private mReportHourlyData As DPADictionary = Nothing
        Private mHistoryFolder As HistoryFolder = Nothing
        Private mTestSummaryData As List(Of TestSummaryData)

        Public Sub New()
            ' empty constructor
        End Sub
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="ORIS"></param>
        ''' <param name="USP"></param>
        ''' <param name="firstDateInQuarter"></param>
        ''' <param name="LKUsage"></param>
        ''' <param name="MP"></param>
        ''' <param name="rawHourly"></param>
        ''' <param name="reportHourly"></param>
        ''' <param name="history"></param>
        ''' <param name="qaTests"></param>
        ''' <param name="qaEvents"></param>
        ''' <param name="exData"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal ORIS As Integer, ByVal USP As String, firstDateInQuarter As Date, ByVal LKUsage As IList(Of ILKAnalyzerUsagePeriod), ByVal MP As MonitoringPlan, _
            ByVal rawHourly As DPADictionary, ByVal reportHourly As DPADictionary, ByVal history As HistoryFolder, ByVal qaTests As List(Of TestSummaryData), ByVal qaEvents As List(Of QACertificationEventData), _
            ByVal exData As List(Of TestExtensionExemptionData))
            mORIS = ORIS
            mUSP = USP
            mFirstDateInQuarter = firstDateInQuarter
            mMonitoringPlan = MP
            mRawHourlyData = rawHourly
            mReportHourlyData = reportHourly
            mHistoryFolder = history

            'build list of LKAnalyzerUsage for specific stack
            mLKUsage = New List(Of ILKAnalyzerUsagePeriod)
            ' Only periods that overlap the quarter are kept: a period must end on or after the
            ' first date and start on or before the last date-time, and the monitoring plan must
            ' accept it. If either list or plan is Nothing, mLKUsage stays an empty list rather
            ' than Nothing.
            Dim reportLastDateTime As Date = CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter)
            If (Not LKUsage Is Nothing) AndAlso (Not mMonitoringPlan Is Nothing) Then
                For Each usage As ILKAnalyzerUsagePeriod In LKUsage
                    If Date.Compare(mFirstDateInQuarter, usage.LastDateHour) <= 0 Then
                        If Date.Compare(reportLastDateTime, usage.FirstDateHour) >= 0 Then
                            If mMonitoringPlan.IsLKUsagePeriodValid(usage) Then
                                mLKUsage.Add(usage)
                            End If
                        End If
                    End If
                Next

            End If

            ' The caller's list is kept as is. All steps read this one list.
            mTestSummaryData = qaTests

        End Sub

        '  All public instance and shared variables and properties.
        ''' <summary>
        ''' The first date in the monitoring period
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FirstDateInQuarter() As Date
            Get
                Return mFirstDateInQuarter
            End Get
            Set(ByVal value As Date)
                ' Changing the quarter here does not filter mLKUsage again. That list still
                ' matches the quarter given to the constructor.
                mFirstDateInQuarter = value
            End Set
        End Property

        ''' <summary>
        ''' user should always be provided the ORIS code (ex. 1234).
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ORIS() As Integer
            Get
                Return mORIS
            End Get
            Set(ByVal value As Integer)
                mORIS = value
            End Set
        End Property

        ''' <summary>
        ''' NOTE:  may return: ""
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property USPID() As String
            Get
                ' The field starts as "", so this returns Nothing only if Nothing was set.
                Return mUSP
            End Get
            Set(ByVal value As String)
                mUSP = value
            End Set
        End Property

        Public Property RawHourlyData() As DPADictionary
            Get
                Return mRawHourlyData
            End Get
            Set(ByVal value As DPADictionary)
                mRawHourlyData = value
            End Set
        End Property

        Public Property ReportHourlyData() As DPADictionary
            Get
                Return mReportHourlyData
            End Get
            Set(ByVal value As DPADictionary)
                mReportHourlyData = value
            End Set
        End Property

        Public Property HistoryFolder() As HistoryFolder
            Get
                Return mHistoryFolder
            End Get
            Set(ByVal value As HistoryFolder)
                mHistoryFolder = value
            End Set
        End Property

        Public Property MonitoringPlan() As MonitoringPlan
            Get
                Return mMonitoringPlan
            End Get

            Set(ByVal value As MonitoringPlan)
                ' Setting a plan here does not build mLKUsage. The usage periods are only checked
                ' against the plan inside the constructor.
                mMonitoringPlan = value
            End Set
        End Property

        ''' <summary>
        ''' Used for setting QA Tests
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property QATests() As List(Of TestSummaryData)
            Get
                ' This list is shared with the caller, not copied. Adding to it after construction
                ' changes what every step sees.
                Return mTestSummaryData
            End Get
            Set(ByVal value As List(Of TestSummaryData))
                mTestSummaryData = value
            End Set
        End Property


        '  All public subs and functions.
        ''' <summary>
        ''' routine to check linearity checks
        ''' </summary>
        ''' <returns>true of the operation was successful</returns>
        ''' <remarks></remarks>
        Public Function Step_CheckLinearities() As Boolean
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'VARIABLES:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim success As Boolean = True    ' true if things worked as expected
            Dim linearities As New List(Of TestSummaryData)()
            Dim confList As List(Of DataCheck_Linearities.LinearityConflicts) ' conflict list
            Dim desiredAction As String = ""    ' the desired action

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'CODE:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            'look for linearities in current QA
            'call data check
            'raise the error and make fail

            'get relevent linearities
            If Not mTestSummaryData Is Nothing Then
                ' Only linearity tests from the current file are checked for conflicts. Official
                ' tests are added later just for the missing and duplicate checks.
                For Each test In mTestSummaryData
                    If test.TestTypeCode = TestTypeCodeType.Linearity Then
                        linearities.Add(test)
                    End If
                Next
            End If

            confList = New List(Of DataCheck_Linearities.LinearityConflicts)

            'call check linearities
            If Not DataCheck_Linearities.CheckLinearities(mMonitoringPlan, linearities, confList, mRawHourlyData, mLKUsage) Then
                ' A False result with conflicts is judged by the conflict severities below. Only a
                ' False result with an empty conflict list fails the step outright.
                If confList.Count = 0 Then
                    success = False
                End If
            End If

            'DISPLAY THE CONFLICTS
            desiredAction = ""
            'display the conflicts
            For Each conflict As DataCheck_Linearities.LinearityConflicts In confList
                ' Only the Yes and YesWithMsgBox display levels raise a message. Any other level
                ' is handled for success only and shown to no one.
                Select Case conflict.UserDisplay
                    Case DataCheck_Linearities.LinearityConflicts.LinConflictUserDisplayLevelEnum.Yes
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BQAM-0331", conflict.Description)
                    Case DataCheck_Linearities.LinearityConflicts.LinConflictUserDisplayLevelEnum.YesWithMsgBox
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Gui, "BQAM-0400", conflict.Description)
                End Select

                'print message and/or set success status
                Select Case conflict.Severity
                    ' Numeric severities 1 to 3 fail the step. A Failed conflict leaves success
                    ' unchanged and only adds a line to the advisory text.
                    Case 1, 2, 3
                        success = False
                        'the rest of these are not in the QA but instead the Official Data
                    Case DataCheck_Linearities.LinearityConflicts.LinConflictSeverityEnum.Failed
                        desiredAction &= "Component '" & conflict.CID & "' of Unit/Stack '" & conflict.USPID & "' failed its Linearity.  "
                        desiredAction &= vbCrLf
                End Select
            Next

            ' Failed tests are gathered into one advisory so the user sees a single dialog rather
            ' than one per component.
            If desiredAction <> "" Then
                MessageRaising.RaiseMessage(SeverityLevel.Advisory, UserDisplayLevel.Gui, "BQAM-0332", desiredAction & "See 40CFR75 Appendix B 2.2.3(e).")
            End If

            Dim allLinearities As New List(Of TestSummaryData)
            allLinearities.AddRange(linearities)

            If Not mHistoryFolder Is Nothing Then
                ' Official linearities for this quarter are added to the current file's tests so
                ' the missing check sees both. Only allLinearities goes to that check; the
                ' conflict check above saw the current file alone.
                allLinearities.AddRange(mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.Linearity, mFirstDateInQuarter, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), HistoryQACertFileCollection.QATestReturnOptions.AllTests).Values)
            Else
                ' Without history the completeness and duplicate checks cannot see official data,
                ' so the step fails here.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0248", "Unable to check Linearities completely without history folder.")
                success = False
            End If

            ' Non-short-circuit And, so the missing-linearity check still runs and raises its
            ' messages after an earlier failure. Switching to AndAlso would hide those messages.
            success = success And DataCheck_Linearities.CheckForMissingLinearities(mMonitoringPlan, allLinearities, mRawHourlyData, Nothing)

            'check to see if there are any duplicate test numbers
            If Not mHistoryFolder Is Nothing Then

                If linearities.Count <> 0 Then
                    Dim official As SortedList(Of String, TestSummaryData) = mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.Linearity, _
                            CalendarRoutines.GetLastDateInQuarter(mFirstDateInQuarter), 0)
                    For Each test As TestSummaryData In linearities
                        ' The key is USPID, a space, then TestNumber, e.g. "CS001" and "L123" give
                        ' "CS001 L123". A test number that matches official data under the same
                        ' unit/stack fails the step.
                        If official.ContainsKey(test.USPID & " " & test.TestNumber) Then
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.ReallyBadError, UserDisplayLevel.Normal, "BQAM-0249", String.Format("Duplicate test number '{0}' found in official data folder.", test.TestNumber))
                        End If
                    Next
                End If

            End If

            Return success
        End Function

        ''' <summary>
        ''' routine to check SFTL checks
        ''' </summary>
        ''' <returns>true of the operation was successful</returns>
        ''' <remarks></remarks>
        Public Function Step_CheckSFTLChecks() As Boolean
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'VARIABLES:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim success As Boolean = True    ' true if things worked as expected
            Dim SFTLChecks As New List(Of TestSummaryData)      'list of SFTL checks
            Dim analyses As New List(Of TestSummaryData)    ' list containing sftl analysis
            Dim SFTLrequests As List(Of TestSummaryData)    ' list containing tests from the history folder
            Dim conflicts As List(Of DataCheck_SFTL.SFTLConflicts)  'conflict object
            Dim desiredAction As String = ""    ' the desired action

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'CODE:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            'look for SFTL analyses in QAcert file
            'call data check
            'raise the error and make fail

            'get relevent SFTL checks and analyses in current QA file
            If Not mTestSummaryData Is Nothing Then
                ' Checks and analyses from this file are split by type. Other test types are
                ' ignored by this step.
                For Each test In mTestSummaryData
                    If test.TestTypeCode = TestTypeCodeType.StackFlowToLoadCheck Then
                        SFTLChecks.Add(test)
                    ElseIf test.TestTypeCode = TestTypeCodeType.StackFlowToLoadAnalysis Then
                        analyses.Add(test)
                    End If
                Next
            End If
            ' find all qa tests in official quarters
            SFTLrequests = New List(Of TestSummaryData)
            If Not mHistoryFolder Is Nothing Then
                ' Analyses from official quarters up to the quarter's last date are added so that
                ' checks in this file can be matched against earlier analyses. Only the analysis
                ' type is kept from the result.
                SFTLrequests.AddRange(mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.StackFlowToLoadAnalysis, CalendarRoutines.GetLastDateInQuarter(mFirstDateInQuarter), HistoryQACertFileCollection.QATestReturnOptions.PerformanceSpecTestRequiredOnly).Values)
            End If
            For Each test In SFTLrequests
                If test.TestTypeCode = TestTypeCodeType.StackFlowToLoadAnalysis Then
                    analyses.Add(test)
                End If
            Next

            conflicts = New List(Of DataCheck_SFTL.SFTLConflicts)

            'call check SFTL analysis
            If Not DataCheck_SFTL.CheckSFTLAnalysis(mMonitoringPlan, SFTLChecks, analyses, conflicts) Then
                If conflicts.Count = 0 Then
                    success = False
                End If
            End If

            'DISPLAY THE CONFLICTS
            desiredAction = ""
            'display the conflicts
            For Each conflict As DataCheck_SFTL.SFTLConflicts In conflicts
                Select Case conflict.UserDisplay
                    Case DataCheck_SFTL.SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BQAM-0333", conflict.Description)
                    Case DataCheck_SFTL.SFTLConflicts.SFTLConflictUserDisplayLevelEnum.YesWithMsgBox
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Gui, "BQAM-0401", conflict.Description)
                End Select

                'print message and/or set success status
                Select Case conflict.Severity
                    ' Only severities 1 and 2 fail this step. Failed conflicts only add to the
                    ' advisory text.
                    Case 1, 2
                        'SFTL analysis are required 
                        success = False
                        'the rest of these are not in the QA but instead the Official Data
                    Case DataCheck_SFTL.SFTLConflicts.SFTLConflictSeverityEnum.Failed
                        desiredAction &= "System '" & conflict.MID & "' of Unit/Stack '" & conflict.USPID & "' failed its Flow-to-Load test.  "
                        desiredAction &= vbCrLf
                End Select
            Next

            If desiredAction <> "" Then
                MessageRaising.RaiseMessage(SeverityLevel.Advisory, UserDisplayLevel.Gui, "BQAM-0334", desiredAction & "See 40CFR75 Appendix B 2.2.5(a)(8).")
            End If

            Dim allSFTLChecks As New List(Of TestSummaryData)
            allSFTLChecks.AddRange(SFTLChecks)

            If Not mHistoryFolder Is Nothing Then
                ' Official SFTL checks for this quarter are added, so the missing-or-extraneous
                ' check counts both official and current checks.
                allSFTLChecks.AddRange(mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.StackFlowToLoadCheck, mFirstDateInQuarter, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), HistoryQACertFileCollection.QATestReturnOptions.AllTests).Values)
            Else
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BQAM-0250", "Unable to check Stack Flow-to-Load checks completely without history folder.")
            End If

            ' Non-short-circuit And keeps this check and its messages running even after success
            ' is already False.
            success = success And DataCheck_SFTL.CheckForMissingOrExtraneousSFTLAnalysis(mMonitoringPlan, allSFTLChecks, mRawHourlyData, Nothing)

            'check to see if there are any duplicate test numbers
            If Not mHistoryFolder Is Nothing Then

                If SFTLChecks.Count <> 0 Then
                    ' Official checks up to the quarter's last date-time are fetched. A current
                    ' check whose number is already in official data counts as a duplicate.
                    Dim official As SortedList(Of String, TestSummaryData) = mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.StackFlowToLoadCheck, _
                            CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), HistoryQACertFileCollection.QATestReturnOptions.AllTests)
                    For Each test As TestSummaryData In SFTLChecks
                        If official.ContainsKey(test.USPID & " " & test.TestNumber) Then
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.ReallyBadError, UserDisplayLevel.Normal, "BQAM-0251", String.Format("Duplicate test number '{0}' found in official data folder.", test.TestNumber))
                        End If
                    Next
                End If

            End If

            Return success
        End Function

        ''' <summary>
        ''' routine to check SFTL References
        ''' </summary>
        ''' <returns>true of the operation was successful</returns>
        ''' <remarks></remarks>
        Public Function Step_CheckSFTLReferences() As Boolean
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'VARIABLES:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim success As Boolean = True    ' true if things worked as expected
            Dim analysis As New List(Of TestSummaryData)    ' list containing sftl analysis 
            Dim references As New List(Of TestSummaryData)  ' list that contains the reference RATAs
            Dim SFTLrequests As List(Of TestSummaryData)    ' list containing tests from the history folder
            Dim conflicts As List(Of DataCheck_SFTL.SFTLConflicts)  'conflict object

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'CODE:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            'look for sftl analysis and reference RATAs in current qacert file
            'call data check
            'raise the error and make fail

            'get relevent sftl analysis in current QA file
            If Not mTestSummaryData Is Nothing Then
                ' RATAs from this file are used as references here, while Step_CheckRATAs checks
                ' them on their own.
                For Each test In mTestSummaryData
                    If test.TestTypeCode = TestTypeCodeType.StackFlowToLoadAnalysis Then
                        analysis.Add(test)
                    ElseIf test.TestTypeCode = TestTypeCodeType.RATA Then
                        references.Add(test)
                    End If
                Next
            End If

            ' find all qa tests in official quarters
            SFTLrequests = New List(Of TestSummaryData)
            If Not mHistoryFolder Is Nothing Then
                ' RATAs from official quarters up to the quarter's end serve as reference tests
                ' along with the RATAs in this file.
                SFTLrequests.AddRange(mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.RATA, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), HistoryQACertFileCollection.QATestReturnOptions.PerformanceSpecTestRequiredOnly).Values)
            End If
            For Each test In SFTLrequests
                If test.TestTypeCode = TestTypeCodeType.RATA Then
                    references.Add(test)
                End If
            Next

            conflicts = New List(Of DataCheck_SFTL.SFTLConflicts)

            'call check SFTL references
            If Not DataCheck_SFTL.CheckSFTLReferences(mMonitoringPlan, analysis, references, conflicts) Then
                If conflicts.Count = 0 Then
                    success = False
                End If
            End If

            'display the conflicts
            For Each conflict As DataCheck_SFTL.SFTLConflicts In conflicts
                Select Case conflict.UserDisplay
                    Case DataCheck_SFTL.SFTLConflicts.SFTLConflictUserDisplayLevelEnum.Yes
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BQAM-0582", conflict.Description)
                    Case DataCheck_SFTL.SFTLConflicts.SFTLConflictUserDisplayLevelEnum.YesWithMsgBox
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Gui, "BQAM-0583", conflict.Description)
                End Select

                'print message and/or set success status
                Select Case conflict.Severity
                    ' Only severities 1 and 2 fail this step. No advisory text is built here, so a
                    ' Failed severity produces no summary message.
                    Case 1, 2
                        'SFTL references are required 
                        success = False
                End Select
            Next

            'check to see if there are any duplicate test numbers
            If Not mHistoryFolder Is Nothing Then

                If analysis.Count <> 0 Then
                    Dim official As SortedList(Of String, TestSummaryData) = mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.StackFlowToLoadAnalysis, _
                            CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), 0)
                    For Each test As TestSummaryData In analysis
                        If official.ContainsKey(test.USPID & " " & test.TestNumber) Then
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.ReallyBadError, UserDisplayLevel.Normal, "BQAM-0584", String.Format("Duplicate test number '{0}' found in offical data folder.", test.TestNumber))
                        End If
                    Next
                End If

            End If

            Return success
        End Function

        ''' <summary>
        ''' routine to check FFTL checks
        ''' </summary>
        ''' <returns>true of the operation was successful</returns>
        ''' <remarks></remarks>
        Public Function Step_CheckFFTLChecks() As Boolean
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'VARIABLES:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim success As Boolean = True    ' true if things worked as expected
            Dim FFTLChecks As New List(Of TestSummaryData)      'list of FFTL checks
            Dim analyses As New List(Of TestSummaryData)    ' list containing FFTL analyses
            Dim FFTLrequests As List(Of TestSummaryData)    ' list containing tests from the history folder
            Dim conflicts As List(Of DataCheck_FFTL.FFTLConflicts)
            Dim desiredAction As String = ""    ' the desired action

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'CODE:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            'look for FFTL analyses in QAcert file
            'call data check
            'raise the error and make fail

            'get relevent FFTL checks and analyses in current QA file
            If Not mTestSummaryData Is Nothing Then
                For Each test In mTestSummaryData
                    If test.TestTypeCode = TestTypeCodeType.FuelFlow2LoadCheck Then
                        FFTLChecks.Add(test)
                    ElseIf test.TestTypeCode = TestTypeCodeType.FuelFlow2LoadAnalysis Then
                        analyses.Add(test)
                    End If
                Next
            End If
            ' find all qa tests in official quarters
            FFTLrequests = New List(Of TestSummaryData)
            If Not mHistoryFolder Is Nothing Then
                ' Official analyses up to the quarter's last date-time are combined with this
                ' file's analyses before the checks are matched against them.
                FFTLrequests.AddRange(mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.FuelFlow2LoadAnalysis, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), HistoryQACertFileCollection.QATestReturnOptions.PerformanceSpecTestRequiredOnly).Values)
            End If
            For Each test In FFTLrequests
                If test.TestTypeCode = TestTypeCodeType.FuelFlow2LoadAnalysis Then
                    analyses.Add(test)
                End If
            Next

            conflicts = New List(Of DataCheck_FFTL.FFTLConflicts)
            'call check FFTL checks
            If Not DataCheck_FFTL.CheckFFTLAnalysis(mMonitoringPlan, FFTLChecks, analyses, conflicts) Then
                If conflicts.Count = 0 Then
                    success = False
                End If
            End If

            'DISPLAY THE CONFLICTS
            desiredAction = ""
            'display the conflicts
            For Each conflict As DataCheck_FFTL.FFTLConflicts In conflicts
                Select Case conflict.UserDisplay
                    Case DataCheck_FFTL.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BQAM-0335", conflict.Description)
                    Case DataCheck_FFTL.FFTLConflicts.FFTLConflictUserDisplayEnum.YesWithMsgBox
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Gui, "BQAM-0335", conflict.Description)
                End Select

                'print message and/or set success status
                Select Case conflict.Severity
                    Case 1, 2
                        'FFTL analysis are required 
                        success = False
                        'the rest of these are not in the QA but instead the Official Data
                    Case DataCheck_FFTL.FFTLConflicts.FFTLConflictSeverityEnum.Failed
                        desiredAction &= "System '" & conflict.MID & "' of Unit/Pipe '" & conflict.USPID & "' failed its Fuel Flow-to-Load Analysis.  "
                        desiredAction &= vbCrLf
                End Select
            Next

            If desiredAction <> "" Then
                MessageRaising.RaiseMessage(SeverityLevel.Advisory, UserDisplayLevel.Gui, "BQAM-0336", desiredAction & "See 40CFR75 Appendix D 2.1.7.4.")
            End If

            ' Only checks from the current file are passed here; no official checks are added for
            ' this test, unlike linearity and SFTL.
            success = success And DataCheck_FFTL.CheckForExtraneousFFTLAnalysis(mMonitoringPlan, FFTLChecks, mRawHourlyData, Nothing)

            'check to see if there are any duplicate test numbers
            If Not mHistoryFolder Is Nothing Then

                If FFTLChecks.Count <> 0 Then
                    Dim official As SortedList(Of String, TestSummaryData) = mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.FuelFlow2LoadCheck, _
                             CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), HistoryQACertFileCollection.QATestReturnOptions.AllTests)
                    For Each test As TestSummaryData In FFTLChecks
                        If official.ContainsKey(test.USPID & " " & test.TestNumber) Then
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.ReallyBadError, UserDisplayLevel.Normal, "BQAM-0252", String.Format("Duplicate test number '{0}' found in official data folder.", test.TestNumber))
                        End If
                    Next
                End If

            End If

            Return success
        End Function


        ''' <summary>
        ''' routine to check FFTL baselines
        ''' </summary>
        ''' <returns>true of the operation was successful</returns>
        ''' <remarks></remarks>
        Public Function Step_CheckFFTLBaselines() As Boolean
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'VARIABLES:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim success As Boolean = True    ' true if things worked as expected
            Dim analyses As New List(Of TestSummaryData)    ' list containing FFTL analyses
            Dim baselines As New List(Of TestSummaryData)  ' list containing baseline and commissioning herein
            Dim gammaOrBias As New List(Of TestSummaryData) ' list containing gamma or bias; this is used by fftl baseline
            Dim FFTLRequests As IList(Of TestSummaryData)    ' list contining any FFTL requests
            Dim conflicts As List(Of DataCheck_FFTL.FFTLConflicts)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'CODE:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            'look for FFTL analyses in QAcert file
            'call data check
            'raise the error and make fail

            'get relevent FFTL checks and analyses in current QA file
            If Not mTestSummaryData Is Nothing Then
                ' Bias parameter tests go to a separate list that the baseline check uses together
                ' with the baselines.
                For Each test In mTestSummaryData
                    If test.TestTypeCode = TestTypeCodeType.FuelFlow2LoadAnalysis Then
                        analyses.Add(test)
                    ElseIf test.TestTypeCode = TestTypeCodeType.FuelFlow2LoadBaseline OrElse test.TestTypeCode = TestTypeCodeType.FuelFlow2LoadCommissioningTest Then
                        ' Baselines and commissioning tests share one list, so the baseline check
                        ' treats both as baselines.
                        baselines.Add(test)
                    ElseIf test.TestTypeCode = TestTypeCodeType.FuelFlowBiasParameters Then
                        gammaOrBias.Add(test)
                    End If
                Next
            End If

            ' Three separate queries gather official baselines, commissioning tests and bias
            ' parameters. The type filter keeps only the queried type from each result.
            If Not mHistoryFolder Is Nothing Then
                'find all qa tests in official quarters
                FFTLRequests = mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.FuelFlow2LoadBaseline, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), HistoryQACertFileCollection.QATestReturnOptions.PerformanceSpecTestRequiredOnly).Values
                ' Values may come back as Nothing. This guard skips the loop rather than throwing.
                If Not FFTLRequests Is Nothing Then
                    For Each test In FFTLRequests
                        If test.TestTypeCode = TestTypeCodeType.FuelFlow2LoadBaseline Then
                            baselines.Add(test)
                        End If
                    Next
                End If
                FFTLRequests = mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.FuelFlow2LoadCommissioningTest, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), HistoryQACertFileCollection.QATestReturnOptions.PerformanceSpecTestRequiredOnly).Values
                If Not FFTLRequests Is Nothing Then
                    For Each test In FFTLRequests
                        If test.TestTypeCode = TestTypeCodeType.FuelFlow2LoadCommissioningTest Then
                            baselines.Add(test)
                        End If
                    Next
                End If
                FFTLRequests = mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.FuelFlowBiasParameters, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), HistoryQACertFileCollection.QATestReturnOptions.PerformanceSpecTestRequiredOnly).Values
                If Not FFTLRequests Is Nothing Then
                    For Each test In FFTLRequests
                        If test.TestTypeCode = TestTypeCodeType.FuelFlowBiasParameters Then
                            gammaOrBias.Add(test)
                        End If
                    Next
                End If
            End If

            conflicts = New List(Of DataCheck_FFTL.FFTLConflicts)

            'call check FFTL baselines
            If Not DataCheck_FFTL.CheckFFTLBaseline(mMonitoringPlan, analyses, baselines, gammaOrBias, conflicts) Then
                If conflicts.Count = 0 Then
                    success = False
                End If
            End If

            'display the conflicts
            For Each conflict As DataCheck_FFTL.FFTLConflicts In conflicts
                Select Case conflict.UserDisplay
                    Case DataCheck_FFTL.FFTLConflicts.FFTLConflictUserDisplayEnum.Yes
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Normal, "BQAM-0402", conflict.Description)
                    Case DataCheck_FFTL.FFTLConflicts.FFTLConflictUserDisplayEnum.YesWithMsgBox
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Gui, "BQAM-0403", conflict.Description)
                End Select

                'print message and/or set success status
                Select Case conflict.Severity
                    Case 1, 2
                        'FFTL baselines are required 
                        success = False
                End Select
            Next

            'check to see if there are any duplicate test numbers
            If Not mHistoryFolder Is Nothing Then

                ' The duplicate check here covers analyses, not baselines. Baseline test numbers
                ' are not compared with official data.
                If analyses.Count <> 0 Then
                    Dim official As SortedList(Of String, TestSummaryData) = mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.FuelFlow2LoadAnalysis, _
                             CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), 0)
                    For Each test As TestSummaryData In analyses
                        If official.ContainsKey(test.USPID & " " & test.TestNumber) Then
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.ReallyBadError, UserDisplayLevel.Normal, "BQAM-0370", String.Format("Duplicate test number '{0}' found in official data folder.", test.TestNumber))
                        End If
                    Next

                End If

            End If

            Return success
        End Function

        ''' <summary>
        ''' routine to check RATAs
        ''' </summary>
        ''' <returns>true of the operation was successful</returns>
        ''' <remarks></remarks>
        Public Function Step_CheckRATAs() As Boolean
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'VARIABLES:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim success As Boolean = True    ' true if things worked as expected
            Dim rataTests As New List(Of TestSummaryData)    ' list containing RATAs
            Dim conflicts As List(Of DataCheck_RATA.RATAConflict)
            Dim desiredAction As String = ""    ' the desired action
            Dim tempSeverity As SeverityLevel = SeverityLevel.Information    ' severity to display

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'CODE:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            'look for RATAs in QAcert file
            'call data check
            'raise the error and make fail

            'get relevent RATA in current QA file
            If Not mTestSummaryData Is Nothing Then
                ' Only RATAs from the current file are checked. No official RATAs are added for
                ' the conflict check.
                For Each test In mTestSummaryData
                    If test.TestTypeCode = TestTypeCodeType.RATA Then
                        rataTests.Add(test)
                    End If
                Next
            End If

            conflicts = New List(Of DataCheck_RATA.RATAConflict)
            'call check RATAs
            If Not DataCheck_RATA.CheckRATAs(mMonitoringPlan, rataTests, conflicts) Then
                If conflicts.Count = 0 Then
                    success = False
                End If
            End If

            'DISPLAY THE CONFLICTS
            desiredAction = ""
            'display the conflicts
            For Each conflict As DataCheck_RATA.RATAConflict In conflicts
                ' Any severity not listed below keeps SaveAllWork, and that level is used for
                ' display. The severity must be set before the display Select, which reads
                ' tempSeverity.
                tempSeverity = SeverityLevel.SaveAllWork    ' default to pause calc

                'print message and/or set success status
                Select Case conflict.Severity
                    Case DataCheck_RATA.RATAConflict.RATAConflictSeverityEnum.Info
                        'log this conflict as information
                        tempSeverity = SeverityLevel.Information
                    ' Warning and Serious both fail the step, but they are shown at different
                    ' levels, Advisory and ReallyBadError.
                    Case DataCheck_RATA.RATAConflict.RATAConflictSeverityEnum.Warning
                        'raise warning
                        success = False
                        tempSeverity = SeverityLevel.Advisory
                    Case DataCheck_RATA.RATAConflict.RATAConflictSeverityEnum.Serious
                        'Serious error
                        success = False
                        tempSeverity = SeverityLevel.ReallyBadError
                    ' A failed RATA does not clear success. It is logged as Information and added
                    ' to the advisory text below.
                    Case DataCheck_RATA.RATAConflict.RATAConflictSeverityEnum.Failed
                        'aka failed the test.  Just print a message out (no complex flowchart here)
                        tempSeverity = SeverityLevel.Information
                        desiredAction &= "System '" & conflict.MID & "' of Unit/Stack '" & conflict.USPID & "' failed its RATA.  "
                        desiredAction &= vbCrLf
                End Select

                Select Case conflict.UserDisplay
                    Case DataCheck_RATA.RATAConflict.RATAConflictUserDisplayLevelEnum.Yes
                        MessageRaising.RaiseMessage(tempSeverity, UserDisplayLevel.Normal, "BQAM-0526", conflict.Description)
                    Case DataCheck_RATA.RATAConflict.RATAConflictUserDisplayLevelEnum.YesWithMsgBox
                        MessageRaising.RaiseMessage(tempSeverity, UserDisplayLevel.Gui, "BQAM-0527", conflict.Description)
                End Select
            Next

            If desiredAction <> "" Then
                MessageRaising.RaiseMessage(SeverityLevel.Advisory, UserDisplayLevel.Gui, "BQAM-0528", desiredAction & "See 40CFR75 Appendix B 2.3.2(g).")
            End If

            'check to see if there are any duplicate test numbers
            If Not mHistoryFolder Is Nothing Then
                If rataTests.Count <> 0 Then
                    ' A duplicate here fails the step even when the RATA itself had no conflict.
                    Dim official As SortedList(Of String, TestSummaryData) = mHistoryFolder.QACertFiles.GetTestSummarySortedList(mORIS, TestTypeCodeType.RATA, CalendarRoutines.GetLastDateTimeInQuarter(mFirstDateInQuarter), 0)
                    For Each test As TestSummaryData In rataTests
                        If official.ContainsKey(test.USPID & " " & test.TestNumber) Then
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.ReallyBadError, UserDisplayLevel.Normal, "BQAM-0529", String.Format("Duplicate test number '{0}' found in official data folder.", test.TestNumber))
                        End If
                    Next
                End If

            End If
            Return success
        End Function

        ''' <summary>
        ''' Routine to check for missing or extraneous times
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Step_CheckTestTimes() As Boolean
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'VARIABLES:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim success As Boolean = True    ' true if things worked as expected
            Dim firstDate As Date
            Dim lastDate As Date
            Dim hasRequiredTime As Boolean
            Dim insideTheQuarter As Boolean

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'CODE:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'get the dates of the quarter
            firstDate = mFirstDateInQuarter
            ' lastDate is a date-time, so end times are compared up to the quarter's final moment
            ' and not just its last calendar day.
            lastDate = CalendarRoutines.GetLastDateTimeInQuarter(firstDate)

            'look at each test for missing or extraneous DateTimes
            If mTestSummaryData Is Nothing Then Return success
            For Each test In mTestSummaryData

                'reset
                hasRequiredTime = True
                insideTheQuarter = True

                Select Case test.TestTypeCode
                    Case TestTypeCodeType.Linearity
                        '2.2.3 Quality Assurance and Quality Control Requirements
                        'check for missing/wrong dates
                        If (Not (test.BeginDateTime_.HasValue AndAlso test.EndDateTime_.HasValue)) Then
                            hasRequiredTime = False
                        Else
                            If (test.BeginDateTime_.Value < firstDate) OrElse (test.EndDateTime_.Value > lastDate) Then
                                insideTheQuarter = False
                            End If
                        End If
                    Case TestTypeCodeType.StackFlowToLoadCheck
                        '2.2.5 Stack Flow-to-Load Check for Heat Input Rate.
                        If Not test.FirstDateInQuarter_.HasValue Then
                            'Stack Flow-to-Load checks have a first date in quarter requirement for DPaDV
                            hasRequiredTime = False
                        Else

                            ' Only a first date earlier than the quarter is flagged. A later date
                            ' is accepted.
                            If test.FirstDateInQuarter_.Value < firstDate Then
                                insideTheQuarter = False
                            End If
                        End If
                    Case TestTypeCodeType.FuelFlow2LoadCheck
                        If Not test.FirstDateInQuarter_.HasValue Then
                            'F-T-L checks have a first date in quarter requirement for DPaDV
                            hasRequiredTime = False
                        Else
                            If test.FirstDateInQuarter_.Value < firstDate Then
                                insideTheQuarter = False
                            End If
                        End If
                    Case TestTypeCodeType.FuelFlow2LoadAnalysis
                        '2.1.7.4 Certification Tests and On-Going QC Testing. 
                        If Not test.EndDateHour_.HasValue Then
                            hasRequiredTime = False
                        ElseIf test.EndDateHour_.Value > lastDate Then
                            insideTheQuarter = False
                        End If
                    ' Stack flow-to-load analyses carry no time rule here. They always pass this
                    ' step.
                    Case TestTypeCodeType.StackFlowToLoadAnalysis

                        '2.2.5.3  Each required  Flow-to-Load Reference Method assay (i.e., CO2 or O2) for a stack shall be collected and analyzed simultaneously in triplicate (i.e., three analyses  for the pollutant monitor range  being checked using EPA Reference Method 3A or 7E). 

                    Case TestTypeCodeType.RATA
                        '2.3.2 Required RATAs
                        'check for missing/wrong dates
                        If (Not (test.BeginDateTime_.HasValue AndAlso test.EndDateTime_.HasValue)) Then
                            hasRequiredTime = False
                        Else
                            If (test.BeginDateTime_.Value < firstDate) OrElse (test.EndDateTime_.Value > lastDate) Then
                                insideTheQuarter = False
                            End If
                        End If
                    Case Else
                        'do nothing
                End Select

                '   issue an error as necessary
                If (Not hasRequiredTime) Then
                    success = False
                    ' why is this error not required by efds?   does this need to be an error?
                    MessageRaising.RaiseMessage(SeverityLevel.ReallyBadError, UserDisplayLevel.Normal, "BQAM-0143", String.Format("Test '{0}' is missing a required time entry.", test.TestNumber))
                Else
                    If (Not insideTheQuarter) Then
                        success = False
                        ' Out-of-quarter tests are shown only as Advisory but still fail the step.
                        MessageRaising.RaiseMessage(SeverityLevel.Advisory, UserDisplayLevel.Normal, "BQAM-0144", String.Format("Test '{0}' is not for the selected reporting quarter.", test.TestNumber))
                    End If
                End If
            Next

            Return success
        End Function

        ''' <summary>
        ''' Routine to check enumerated values from XML file; is not really required for .NET version
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Step_CheckEnumeratedValues() As Boolean
            Dim success As Boolean = True
            If mTestSummaryData Is Nothing Then Return success
            For Each test In mTestSummaryData
                ' AndAlso stops calling AreEnumValuesOK_ after the first failing test, so later
                ' tests are not checked and raise no messages of their own. The other steps use
                ' And when they must keep running.
                success = success AndAlso test.AreEnumValuesOK_(test.TestNumber)
            Next
            Return success
        End Function

        ''' <summary>
        ''' write the array to the file specified
        ''' </summary>
        ''' <returns>true if successful</returns>
        ''' <remarks></remarks>
        Public Function Step_WriteRecordsToXMLFile(ByVal filename As String) As Boolean
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'VARIABLES:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim success As Boolean = True
            Dim myQualityAssuranceAndCert As QualityAssuranceAndCert
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'CODE:
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If System.IO.File.Exists(filename) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0145", String.Format("Can't write emissions data to file.  ""{0}"" already exists.", filename))
                Return False
            End If

            ' write file
            Try
                myQualityAssuranceAndCert = New QualityAssuranceAndCert
                ' ORIS needs to be changed from an integer to a string (ex. 1234 may be represented as 01234)
                myQualityAssuranceAndCert.ORISCode = mORIS.ToString
                ' The output is always tagged with the 1.3 schema version, whatever the source
                ' data used.
                myQualityAssuranceAndCert.Version_ = QualityAssuranceAndCert.QASchemaVersionType_.x1_3
                ' The loop is inside the Try, so a Nothing QATests list is caught and reported
                ' here rather than thrown to the caller.
                For Each test In mTestSummaryData
                    myQualityAssuranceAndCert.TestSummaryData.Add(test)
                Next
                ' The result of WriteToFile is returned as is. A False from it raises no message
                ' here.
                success = (New QACertWrapper(myQualityAssuranceAndCert)).WriteToFile(filename)
            Catch ex As Exception
                ' Two messages are raised: a readable one with the file name, then the raw message
                ' with its stack trace at SaveAllWork.
                MessageRaising.RaiseMessage(SeverityLevel.ReallyBadError, "BQAM-0146", String.Format("Can't write QA/Cert data to file '{0}'.", filename), ex.Message)
                MessageRaising.RaiseMessage(SeverityLevel.SaveAllWork, "BQAM-0147", ex.Message, ex.StackTrace)
                success = False
            End Try
            Return success
        End Function

    End Class    '  class Main
End Namespace
