Imports System.Linq
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.General

Namespace Lantarel.Breeze.OfficialData

    ''' <summary>
    ''' Holds the history QA/Cert files keyed by each file's Key and answers queries that span all
    ''' of them. Every query walks the files in key order, so where two files define the same test,
    ''' the file with the later key decides what is returned.
    ''' </summary>
    Public Class HistoryQACertFileCollection
        Implements ICollection(Of HistoryQACertFile)

        ''' <summary>
        ''' Sorted by HistoryQACertFile.Key, not by test date.
        ''' </summary>
        Private mMySortedList As New SortedList(Of String, HistoryQACertFile)

#Region "GetTestSummarySortedList"

        ''' <summary>
        ''' Controls how GetTestSummarySortedList treats several tests on the same USP, monitoring
        ''' system, component and span scale. ReturnAll keeps every match; the other two options
        ''' keep one test per such group.
        ''' </summary>
        Public Enum QATestReturnOptions
            ReturnAll
            ReturnEarliest
            ReturnLatest
            AllTests = ReturnAll
            AllVersions = ReturnAll
            ReferenceTests = ReturnAll
            PerformanceSpecTestRequiredOnly = ReturnAll
        End Enum

        ''' <summary>
        ''' Gets the subset of tests having the specified parameter(s)
        ''' </summary>
        ''' <param name="uspID">When blank, test summaries for each/all USP ID will be returned</param>
        ''' <param name="mID">When blank, test summaries for each/all Monitoring System Component will be returned</param>
        ''' <param name="cID">When blank, test summaries for each/all Component will be returned</param>
        Public Function GetTestSummarySortedList(ByVal oris As Integer,
                                                 ByVal uspID As String,
                                                 ByVal mID As String,
                                                 ByVal cID As String,
                                                 ByVal testType As TestTypeCodeType,
                                                 ByVal startTime As DateTime,
                                                 ByVal endTime As DateTime,
                                                 Optional ByVal returnOption As QATestReturnOptions = QATestReturnOptions.ReturnAll) As SortedList(Of String, TestSummaryData)

            ' The result is keyed by USPID, a space and TestNumber. A test number repeated across
            ' files collapses into one entry, while equal test numbers on different USPs stay
            ' apart.
            Dim mySortedList As New SortedList(Of String, TestSummaryData)
            ' These are set by SetStartEndTimesFromTest for each matching summary. A test is kept
            ' only when both lie inside startTime..endTime, so a RATA that begins before startTime
            ' is excluded even if it ends inside the window.
            Dim earliestStartTime As DateTime
            Dim latestStartTime As DateTime

            ' Files are visited in key order, not test date order. Under ReturnAll, the last file
            ' visited that defines a test key decides which summary is returned.
            For Each officialFile In mMySortedList.Values
                Try
                    If officialFile.ORIS = oris Then
                        ' This file-level check lets whole files be skipped. The per-summary USPID
                        ' is still compared below because one file may hold several USPs.
                        If String.IsNullOrEmpty(uspID) OrElse officialFile.ContainsUSPID(uspID) Then

                            'Only continue if the files test datetime range intersect the dates of interest
                            If officialFile.EarliestTestDate <= endTime AndAlso officialFile.LatestTestDate >= startTime Then

                                'If the testType is Fuel Flow-to-Load Baseline or Check
                                'and there is no reference data, the file is skipped
                                ' Also must get the pair tests only if we have reference data
                                If ((testType = TestTypeCodeType.FuelFlowtoLoadBaseline) Or (testType = TestTypeCodeType.FuelFlowtoLoadCheck)) And (officialFile.HasReferenceData = False) Then
                                    ' Do nothing! Do not load the data into mySortedList
                                Else

                                    For Each summary In officialFile.QACertData.TestSummaryData
                                        If summary.TestTypeCode = testType Then

                                            ' A blank uspID, mID or cID matches any value; a
                                            ' non-blank one must be equal.
                                            If String.IsNullOrEmpty(uspID) OrElse uspID = summary.USPID Then
                                                If String.IsNullOrEmpty(mID) OrElse mID = summary.MonitoringSystemID Then
                                                    If String.IsNullOrEmpty(cID) OrElse cID = summary.ComponentID Then

                                                        SetStartEndTimesFromTest(summary, earliestStartTime, latestStartTime)

                                                        'Add summary to sorted list for return
                                                        '==========================================================================================
                                                        'NOTE: This key is identical to the "unique key" used in HistoryQACertFile.Add_TestSummaryData
                                                        'Therefore only one single test summary will ever be in the sorted list for each key.
                                                        '==========================================================================================
                                                        If earliestStartTime >= startTime AndAlso latestStartTime <= endTime Then

                                                            'Added for handling of flow-to-load check pair return
                                                            Dim latestAlreadyAddedTestSummary As TestSummaryData = Nothing
                                                            Dim earliestStartTimeOfAlreadyAddedTestSummary As DateTime
                                                            Dim latestStartTimeOfAlreadyAddedTestSummary As DateTime

                                                            ' ReturnAll skips the search. Only the single-test
                                                            ' options look for an entry in the same series.
                                                            Select Case returnOption
                                                                Case QATestReturnOptions.ReturnAll
                                                                    ' Do nothing



                                                                Case QATestReturnOptions.ReturnEarliest, QATestReturnOptions.ReturnLatest
                                                                    'Get start times of already added test summary
                                                                    '=========================================================================================================================
                                                                    ' NOTE: This key is identical to the "unique key" used in HistoryQACertFile.Add_TestSummaryData
                                                                    ' Therefore only one single test summary will EVER be in the sorted list for each key.
                                                                    '=========================================================================================================================

                                                                    For Each alreadyAddedTestSummary In mySortedList.Values
                                                                        With alreadyAddedTestSummary
                                                                            ' Tests count as the same series when USPID, system,
                                                                            ' component and span scale all match. If several
                                                                            ' entries already in the result match, the last one
                                                                            ' found in the result's key order becomes
                                                                            ' latestAlreadyAddedTestSummary.
                                                                            If summary.USPID = .USPID AndAlso
                                                                               summary.MonitoringSystemID = .MonitoringSystemID AndAlso
                                                                               summary.ComponentID = .ComponentID AndAlso
                                                                               summary.SpanScaleCode = .SpanScaleCode Then

                                                                                ' === Code added to handle Fuel Flow-to-Load Check pairing
                                                                                ' For Flow-to-Load tests we only pair the test report having the same Check Type and Operating Level Code
                                                                                Select Case testType
                                                                                    ' Flow-to-load checks pair only when the first
                                                                                    ' reference record of both tests has the same
                                                                                    ' operating level. When either side has no usable
                                                                                    ' reference, nothing is paired and the current test
                                                                                    ' is simply added beside the others.
                                                                                    Case TestTypeCodeType.FuelFlowtoLoadCheck
                                                                                        Dim ffCurrent As FlowToLoadReferenceData = Nothing
                                                                                        Dim ffAlreadyAdded As FlowToLoadReferenceData = Nothing

                                                                                        If summary.Items.Count = 0 Then
                                                                                            RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.User, "BOD-0071", "QA/Cert test ID '" + summary.TestNumber & "' is does not have any Flow-to-Load reference data.")
                                                                                        ElseIf summary.Items.Count = 1 Then
                                                                                            ffCurrent = TryCast(summary.Items(0), FlowToLoadReferenceData)
                                                                                            If ffCurrent Is Nothing Then
                                                                                                RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.User, "BOD-0072", "Unable to determine Flow-to-Load reference data for test '" & summary.TestNumber & "'.")
                                                                                            End If
                                                                                        Else
                                                                                            RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.User, "BOD-0085", "QA/Cert test ID '" & summary.TestNumber & "' contains to many Flow-to-Load reference records.")
                                                                                            ' With several reference records, the first one
                                                                                            ' still decides the pairing after the message.
                                                                                            ffCurrent = TryCast(summary.Items(0), FlowToLoadReferenceData)
                                                                                            If ffCurrent Is Nothing Then
                                                                                                RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.User, "BOD-0073", "Unable to determine Flow-to-Load reference data for test '" & summary.TestNumber & "'.")
                                                                                            End If
                                                                                        End If


                                                                                        If alreadyAddedTestSummary.Items.Count = 0 Then
                                                                                            RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.User, "BOD-0074", "QA/Cert test ID '" + alreadyAddedTestSummary.TestNumber & "' is does not have any Flow-to-Load reference data.")
                                                                                        ElseIf alreadyAddedTestSummary.Items.Count = 1 Then
                                                                                            ffAlreadyAdded = TryCast(alreadyAddedTestSummary.Items(0), FlowToLoadReferenceData)
                                                                                            If ffAlreadyAdded Is Nothing Then
                                                                                                RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.User, "BOD-0075", "Unable to determine Flow-to-Load reference data for test '" & alreadyAddedTestSummary.TestNumber & "'.")
                                                                                            End If
                                                                                        Else
                                                                                            RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.User, "BOD-0076", "QA/Cert test ID '" & alreadyAddedTestSummary.TestNumber & "' contains to many Flow-to-Load reference records.")
                                                                                            ffAlreadyAdded = TryCast(alreadyAddedTestSummary.Items(0), FlowToLoadReferenceData)
                                                                                            If ffAlreadyAdded Is Nothing Then
                                                                                                RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.User, "BOD-0077", "Unable to determine Flow-to-Load reference data for test '" & alreadyAddedTestSummary.TestNumber & "'.")
                                                                                            End If
                                                                                        End If

                                                                                        If (ffCurrent IsNot Nothing) AndAlso (ffAlreadyAdded IsNot Nothing) Then
                                                                                            If ffCurrent.OperatingLevelCode = ffAlreadyAdded.OperatingLevelCode Then

                                                                                                latestAlreadyAddedTestSummary = alreadyAddedTestSummary
                                                                                                ' The matched entry's times feed the start-time
                                                                                                ' comparison made when the current test is added.
                                                                                                SetStartEndTimesFromTest(latestAlreadyAddedTestSummary, earliestStartTimeOfAlreadyAddedTestSummary, latestStartTimeOfAlreadyAddedTestSummary)

                                                                                            End If
                                                                                        End If
                                                                                        ' === End code for handling Fuel Flow-to-Load Check pairing
                                                                                    Case Else

                                                                                        latestAlreadyAddedTestSummary = alreadyAddedTestSummary
                                                                                        ' Tests other than flow-to-load checks pair on the
                                                                                        ' four IDs alone.
                                                                                        SetStartEndTimesFromTest(latestAlreadyAddedTestSummary, earliestStartTimeOfAlreadyAddedTestSummary, latestStartTimeOfAlreadyAddedTestSummary)
                                                                                End Select
                                                                            End If
                                                                        End With
                                                                    Next

                                                                Case Else
                                                                    ' Do nothing
                                                            End Select


                                                            'Add new test summary to list for comparison and return
                                                            Select Case returnOption
                                                                Case QATestReturnOptions.ReturnAll
                                                                    ' A key already present means the same test number
                                                                    ' for this USP came from another file. The summary
                                                                    ' from the file visited now replaces it.
                                                                    If mySortedList.Keys.Contains(summary.USPID & " " & summary.TestNumber) Then
                                                                        mySortedList(summary.USPID & " " & summary.TestNumber) = summary
                                                                        RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Developer, "BOD-0078", "QA/Cert test ID '" & summary.TestNumber & "' is defined multiple times.  Using data from file '" & officialFile.Filename & "'.")
                                                                    Else
                                                                        mySortedList.Add((summary.USPID & " " & summary.TestNumber), summary)
                                                                    End If

                                                                Case QATestReturnOptions.ReturnLatest
                                                                    'If already added test summary for this test type do not exist (ie are flow-to-load linearities or baseline), or the current test summary start time equals or exceeds the already added test summary
                                                                    'then the already added test summary is removed from the list and the current one is added
                                                                    'otherwise, the already added summary is later than the current so it stays in the list
                                                                    If Not latestAlreadyAddedTestSummary Is Nothing AndAlso latestStartTimeOfAlreadyAddedTestSummary <= latestStartTime Then
                                                                        ' The matched entry is removed before the new key is
                                                                        ' added, so the series keeps a single entry.
                                                                        mySortedList.Remove(latestAlreadyAddedTestSummary.USPID & " " & latestAlreadyAddedTestSummary.TestNumber)
                                                                        If mySortedList.Keys.Contains(summary.USPID & " " & summary.TestNumber) Then
                                                                            mySortedList(summary.USPID & " " & summary.TestNumber) = summary
                                                                            RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Developer, "BOD-0079", "QA/Cert test ID '" & summary.TestNumber & "' is defined multiple times.  Using data from file '" & officialFile.Filename & "'.")
                                                                        Else
                                                                            mySortedList.Add((summary.USPID & " " & summary.TestNumber), summary)
                                                                        End If

                                                                    ElseIf latestAlreadyAddedTestSummary Is Nothing Then
                                                                        ' With no matching entry in the series, the test is
                                                                        ' added as the first of its series.
                                                                        If mySortedList.Keys.Contains(summary.USPID & " " & summary.TestNumber) Then
                                                                            mySortedList(summary.USPID & " " & summary.TestNumber) = summary
                                                                            RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Developer, "BOD-0080", "QA/Cert test ID '" & summary.TestNumber & "' is defined multiple times.  Using data from file '" & officialFile.Filename & "'.")
                                                                        Else
                                                                            mySortedList.Add((summary.USPID & " " & summary.TestNumber), summary)
                                                                        End If
                                                                    End If

                                                                Case QATestReturnOptions.ReturnEarliest
                                                                    'If already added test summary for this test type existed (ie is not a flow-to-load linearity or baseline)
                                                                    'and the current test summary start time is equal to or earlier than the already added test summary
                                                                    'then the already added test summary is removed from the list and the current one is added
                                                                    If Not latestAlreadyAddedTestSummary Is Nothing AndAlso latestStartTimeOfAlreadyAddedTestSummary >= latestStartTime Then
                                                                        mySortedList.Remove(latestAlreadyAddedTestSummary.USPID & " " & latestAlreadyAddedTestSummary.TestNumber)
                                                                        If mySortedList.Keys.Contains(summary.USPID & " " & summary.TestNumber) Then
                                                                            mySortedList(summary.USPID & " " & summary.TestNumber) = summary
                                                                            RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Developer, "BOD-0081", "QA/Cert test ID '" & summary.TestNumber & "' is defined multiple times.  Using data from file '" & officialFile.Filename & "'.")
                                                                        Else
                                                                            mySortedList.Add((summary.USPID & " " & summary.TestNumber), summary)
                                                                        End If

                                                                    ElseIf latestAlreadyAddedTestSummary Is Nothing Then
                                                                        If mySortedList.Keys.Contains(summary.USPID & " " & summary.TestNumber) Then
                                                                            mySortedList(summary.USPID & " " & summary.TestNumber) = summary
                                                                            RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Developer, "BOD-0082", "QA/Cert test ID '" & summary.TestNumber & "' is defined multiple times.  Using data from file '" & officialFile.Filename & "'.")
                                                                        Else
                                                                            mySortedList.Add((summary.USPID & " " & summary.TestNumber), summary)
                                                                        End If
                                                                    End If
                                                            End Select

                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next 'summary
                                End If

                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' An exception from one file is reported and the loop moves on to the next
                    ' file. Summaries already added from the failing file stay in the result.
                    RaiseMessage(SeverityLevel.Error, "BOD-0083", ex.Message)
                End Try

            Next 'officialFile


            Return mySortedList
        End Function

        Public Function GetTestSummarySortedList(ByVal oris As Integer,
                                                 ByVal uspID As String,
                                                 ByVal mID As String,
                                                 ByVal cID As String,
                                                 ByVal testType As TestTypeCodeType,
                                                 ByVal endTime As DateTime,
                                                 Optional ByVal returnOption As QATestReturnOptions = QATestReturnOptions.ReturnAll) As SortedList(Of String, TestSummaryData)

            ' Date.MinValue as the start means only endTime limits which tests are returned.
            Return GetTestSummarySortedList(oris, uspID, mID, cID, testType, Date.MinValue, endTime, returnOption)
        End Function

        Public Function GetTestSummarySortedList(ByVal oris As Integer,
                                                 ByVal uspID As String,
                                                 ByVal testType As TestTypeCodeType,
                                                 ByVal startTime As DateTime,
                                                 ByVal endTime As DateTime,
                                                 Optional ByVal returnOption As QATestReturnOptions = QATestReturnOptions.ReturnAll) As SortedList(Of String, TestSummaryData)

            ' Blank mID and cID match every monitoring system and component.
            Return GetTestSummarySortedList(oris, uspID, "", "", testType, startTime, endTime, returnOption)
        End Function

        Public Function GetTestSummarySortedList(ByVal oris As Integer,
                                                 ByVal uspID As String,
                                                 ByVal testType As TestTypeCodeType,
                                                 ByVal endTime As DateTime,
                                                 Optional ByVal returnOption As QATestReturnOptions = QATestReturnOptions.ReturnAll) As SortedList(Of String, TestSummaryData)

            Return GetTestSummarySortedList(oris, uspID, testType, Date.MinValue, endTime, returnOption)
        End Function

        Public Function GetTestSummarySortedList(ByVal oris As Integer,
                                                 ByVal testType As TestTypeCodeType,
                                                 ByVal endTime As DateTime,
                                                 Optional ByVal returnOption As QATestReturnOptions = QATestReturnOptions.ReturnAll) As SortedList(Of String, TestSummaryData)

            Return GetTestSummarySortedList(oris, "", "", "", testType, endTime, returnOption)
        End Function

        Public Function GetTestSummarySortedList(ByVal oris As Integer,
                                                 ByVal testType As TestTypeCodeType,
                                                 ByVal startTime As DateTime,
                                                 ByVal endTime As DateTime,
                                                 Optional ByVal returnOption As QATestReturnOptions = QATestReturnOptions.ReturnAll) As SortedList(Of String, TestSummaryData)

            Return GetTestSummarySortedList(oris, "", "", "", testType, startTime, endTime, returnOption)
        End Function
#End Region

#Region "GetAppECorrelationDPAForQuarter"

        ''' <summary>
        ''' Fills an hourly DPA for the quarter containing anyDateInQtr with the Appendix E
        ''' correlation test in force for system MID. Each hour gets the latest test whose end time
        ''' is at or before that hour; hours before the earliest such test keep the DPA's initial
        ''' value.
        ''' </summary>
        Public Function GetAppECorrelationDPAForQuarter(ByVal anyDateInQtr As DateTime,
                                                        ByVal oris As Integer,
                                                        ByVal uspID As String,
                                                        ByVal MID As String) As DPA(Of TestSummaryData)

            Dim index As Integer
            ' The DPA is returned even when nothing is found, so callers always get an object for
            ' the quarter.
            Dim myDPA As New DPA(Of TestSummaryData)("Appendix E Correlation: " & MID, CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr), Nothing)

            ' Only endTime is bounded, so tests from earlier quarters are kept. They supply the
            ' hours before the first test completed in this quarter.
            Dim listOfApp_E_QA_Certs As SortedList(Of String, TestSummaryData) = GetTestSummarySortedList(oris,
                                                                                                          uspID,
                                                                                                          TestTypeCodeType.AppECorrelationTest,
                                                                                                          CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr),
                                                                                                          QATestReturnOptions.ReturnAll)

            ' Walking backwards lets RemoveAt drop items without shifting those not yet checked.
            For index = listOfApp_E_QA_Certs.Count - 1 To 0 Step -1
                If listOfApp_E_QA_Certs.Values(index).MonitoringSystemID <> MID Then listOfApp_E_QA_Certs.RemoveAt(index)
            Next

            'Don't trust chronological sorting of File Collection
            'To handle an odd case of when two App E test summaries have the same end date-time, we must create another sorted list of 
            '   Date-times-as-keys and TestNumbers-as-values, based on original sorted list of Test Numbers-as-keys and test summaries-as-values
            Dim intermediateDTTestNumberSortedList As New SortedList(Of DateTime, String)
            For Each ts As String In listOfApp_E_QA_Certs.Keys
                ' End times must be unique. SortedList.Add throws ArgumentException on a second
                ' test with the same EndDateTime_, and this method does not catch it. A test
                ' without EndDateTime_ is keyed as DateTime.MinValue, so it sorts first and covers
                ' every remaining hour back to the quarter start.
                intermediateDTTestNumberSortedList.Add(listOfApp_E_QA_Certs(ts).EndDateTime_.GetValueOrDefault(), ts)
            Next
            index = intermediateDTTestNumberSortedList.Count - 1

            If index < 0 Then
                RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Developer, "BOD-0067", "No Appendix E Correlation data found in official data folder.")
                Return myDPA
            End If

            Dim currTestSummary As TestSummaryData = listOfApp_E_QA_Certs(intermediateDTTestNumberSortedList.Values(index))
            ' Tests ending at or after the DPA end are passed over. The walk starts from the
            ' latest test that ends before it.
            Do While (currTestSummary IsNot Nothing) AndAlso (currTestSummary.EndDateTime_.GetValueOrDefault() >= myDPA.EndDate)
                index -= 1

                If index >= 0 Then
                    currTestSummary = listOfApp_E_QA_Certs(intermediateDTTestNumberSortedList.Values(index))
                Else
                    currTestSummary = Nothing
                End If
            Loop

            Dim currDate As DateTime = myDPA.EndDate
            Do While (currTestSummary IsNot Nothing) AndAlso (CalendarRoutines.GetFirstDateInQuarter(currTestSummary.EndDateTime_.GetValueOrDefault()) <= myDPA.BeginDate)

                ' Worked example: with tests ending at quarter hour 100 and quarter hour 500,
                ' hours 500 to the end get the second test and hours 100 to 499 get the first.
                ' Hours 0 to 99 keep the DPA's initial value.
                Do While (currDate >= myDPA.BeginDate) AndAlso (currDate >= currTestSummary.EndDateTime_.GetValueOrDefault())
                    myDPA.SetValue(currDate, currTestSummary)
                    currDate = currDate.AddHours(-1)
                Loop

                ' Once the first hour of the quarter is filled, no earlier test is needed.
                If currDate < myDPA.BeginDate Then Exit Do

                'see if you need to advance the test summary
                'A new test summary must be used if the data time would get the previous new summary when successively moved earlier 
                index -= 1

                If index >= 0 Then
                    currTestSummary = listOfApp_E_QA_Certs(intermediateDTTestNumberSortedList.Values(index))
                    ' Because end times are unique and sorted, this only holds when the earlier
                    ' test ends within the same hourly step as the later one. The earlier test
                    ' then takes over from currDate after the warning.
                    If currTestSummary.EndDateTime_.GetValueOrDefault() >= currDate Then
                        RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Developer, "BOD-0068", String.Format("Appendix E Correlation test summary '{0}' has a completion date that conflicts with other tests.", currTestSummary.EndDateTime_.GetValueOrDefault()))
                    End If
                Else
                    currTestSummary = Nothing
                End If

            Loop

            Return myDPA
        End Function

        '''' <summary>
        '''' This version of GetAppECorrelationDPAForQuarter differs from the baseline in that the UnitStackPipeId 
        '''' is used to select correct MIDs in Appendix E Heat Input Data.
        '''' </summary>
        Public Function GetAppECorrelationDPAForQuarter(ByVal anyDateInQtr As DateTime,
                                                        ByVal mp As XmlMonPlan.MonitoringPlan,
                                                        ByVal uspID As String,
                                                        ByVal fuel As String) As DPA(Of TestSummaryData)

            Dim index As Integer
            Dim beginDate As DateTime = CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
            Dim endDate As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr)

            ' Uses the same filling rule as the MID overload, but tests are selected by the fuel
            ' flow system named in their heat-input runs rather than by the test's own MID.
            Dim myDPA As New DPA(Of TestSummaryData)("Appendix E Correlation: " & fuel, CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr), Nothing)
            ' Each failed precondition returns the empty DPA after a message instead of throwing.
            If mp Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, UserDisplayLevel.Developer, "BOD-0092", "Cannot find Appendix E correlation data without supplying a monitoring plan.")
                Return myDPA
            End If

            Dim usp As XmlMonPlan.IUnitStackPipe = mp.FindUnitStackPipe_(uspID)
            If usp Is Nothing Then
                RaiseMessage(SeverityLevel.Severe, UserDisplayLevel.Developer, "BOD-0093", "Cannot find Unit/Stack/Pipe '" & uspID & "' definition in supplied monitoring plan.")
                Return myDPA
            End If

            'In the RevA upload software 
            'The 3rd component of the path of the App E Hourly File MUST correspond to the Fuel Flow System MID defined in the AppECorrelationTestSummaryData that is defined within the QA/Cert XML file.
            'Therefore these 3rd components (Fuel Flow System MIDs) MUST NOT CONFLICT WITH ANOTHER APP E FUEL FLOW SYSTEM MID FOR THE SAME FUEL. 

            Dim listOfApp_E_QA_Certs As SortedList(Of String, TestSummaryData) = GetTestSummarySortedList(mp.ORISCode_,
                                                                                                          uspID,
                                                                                                          TestTypeCodeType.AppECorrelationTest,
                                                                                                          CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr),
                                                                                                          QATestReturnOptions.ReturnAll)

            Dim systemFuelCode As SystemFuelCodeType
            ' The fuel must equal an enum name exactly. Checking first keeps Parse from throwing
            ' on an unknown name.
            If Array.IndexOf([Enum].GetNames(GetType(SystemFuelCodeType)), fuel) >= 0 Then
                systemFuelCode = SystemFuelCodeType.Parse(GetType(SystemFuelCodeType), fuel)
                ' MIX is refused and the empty DPA is returned.
                If systemFuelCode = SystemFuelCodeType.MIX Then
                    RaiseMessage(SeverityLevel.Severe, UserDisplayLevel.Developer, "BOD-0094", "Software is not prepared to handle mixed Appendix E correlation curves.")
                    Return myDPA
                End If
            Else
                RaiseMessage(SeverityLevel.Severe, UserDisplayLevel.Developer, "BOD-0095", "Fuel " & fuel & " is not valid fuel code type.")
                Return myDPA
            End If

            ' Walking backwards means RemoveAt further down leaves the unvisited indices in place.
            For index = listOfApp_E_QA_Certs.Count - 1 To 0 Step -1

                'This code applies if the current test summary IS in the current file and the current MID 
                ' was also DEFINED in the related Aggregate Hourly Emission File
                Dim tsd As TestSummaryData = listOfApp_E_QA_Certs.Values(index)

                ' An empty string means no fuel flow MID has been found for this test yet.
                Dim flowMonSysID As String = ""
                Dim validFlowMonSystem As Boolean = False

                'Since in the upload software an exception is thrown when the Fuel Flow MID defined in the QA Cert file is not found in the monitoring plan
                '  then we can reasonable assume that the command line application can do the same;
                ' However since we have the AppEHeatInputDetails class available to also obtain the subcomponent ID we can look the MonitorSystemID, and 
                '  all tests of multi-load tests should have the same ID -- and if they don't we just don't worry about except that we warn the user. 
                For Each tsditem In tsd.Items
                    Dim appecort As AppECorrelationTestSummaryData = TryCast(tsditem, AppECorrelationTestSummaryData)
                    If appecort IsNot Nothing Then
                        For Each appecr In appecort.AppECorrelationTestRunData
                            ' Oil fuel codes read the oil heat-input record of each run, and every
                            ' other fuel code reads the gas record. The first MID found is kept
                            ' for the whole test, and a different MID in a later run is reported
                            ' and ignored.
                            If (systemFuelCode = SystemFuelCodeType.DSL) Or (systemFuelCode = SystemFuelCodeType.OOL) Or (systemFuelCode = SystemFuelCodeType.OIL) Then

                                If appecr.AppendixEHeatInputFromOilData IsNot Nothing Then
                                    If flowMonSysID = "" Then
                                        flowMonSysID = appecr.AppendixEHeatInputFromOilData.MonitoringSystemID
                                    ElseIf appecr.AppendixEHeatInputFromOilData.MonitoringSystemID <> flowMonSysID Then
                                        RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Developer, "BOD-0096", "Multiple oil fuel flow system MIDs (" & flowMonSysID & ", " & appecr.AppendixEHeatInputFromOilData.MonitoringSystemID & ") are defined for the Appendix E heat input data of test '" & tsd.TestNumber & "'; MID " & appecr.AppendixEHeatInputFromOilData.MonitoringSystemID & " will be ignored.")
                                    End If
                                End If

                            Else
                                If appecr.AppendixEHeatInputFromGasData IsNot Nothing Then
                                    If flowMonSysID = "" Then
                                        flowMonSysID = appecr.AppendixEHeatInputFromGasData.MonitoringSystemID
                                    ElseIf appecr.AppendixEHeatInputFromGasData.MonitoringSystemID <> flowMonSysID Then
                                        RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Developer, "BOD-0097", "Two gas fuel flow system MIDs (" & flowMonSysID & ", " & appecr.AppendixEHeatInputFromGasData.MonitoringSystemID & ") are defined for the Appendix E heat input data of test '" & tsd.TestNumber & "'; MID " & appecr.AppendixEHeatInputFromGasData.MonitoringSystemID & " will be ignored.")
                                    End If
                                End If

                            End If
                        Next
                    End If
                Next

                ' A test with no fuel flow MID in any run stays invalid and is removed below.
                If (flowMonSysID <> "") Then
                    Dim monSys As MonitoringSystemData = usp.FindMonSystem_(flowMonSysID)
                    ' A system is valid only when it exists on this USP, burns the requested fuel
                    ' and is of type GAS, OILM or OILV.
                    If (monSys IsNot Nothing) AndAlso (monSys.FuelCode = systemFuelCode) Then
                        Select Case monSys.SystemTypeCode
                            Case SystemTypeCodeType.GAS, SystemTypeCodeType.OILM, SystemTypeCodeType.OILV
                                validFlowMonSystem = True
                        End Select
                    End If
                    'if the current usp is a unit then QA Cert data may have been reported at the common pipe level

                    If Not validFlowMonSystem AndAlso usp.IsUnit_() AndAlso (Not mp.IsSimplex_) Then

                        For Each unitConfig In mp.UnitStackConfigurationData
                            ' The code below works only if begin or the end date of the quarter is within the configuration (active) period
                            If unitConfig.IsConfigurationActive_(beginDate) OrElse unitConfig.IsConfigurationActive_(endDate) Then

                                ' Unit IDs are compared case-insensitively.
                                If String.Compare(unitConfig.UnitID, usp.ID_, True) = 0 Then

                                    Dim stack As StackPipeData = mp.FindStackPipe_(unitConfig.StackPipeID)
                                    ' Only common pipes count; a linked location that is not a
                                    ' common pipe is not searched.
                                    If (stack IsNot Nothing) AndAlso (UnitStackPipeIDFunctions.IsCommonPipeID(unitConfig.StackPipeID)) Then
                                        monSys = stack.FindMonSystem_(flowMonSysID)
                                        If (monSys IsNot Nothing) AndAlso (monSys.FuelCode = systemFuelCode) Then

                                            Select Case monSys.SystemTypeCode
                                                Case SystemTypeCodeType.GAS, SystemTypeCodeType.OILM, SystemTypeCodeType.OILV
                                                    validFlowMonSystem = True
                                                    ' Leaves the unitConfig loop at the first valid
                                                    ' match.
                                                    Exit For
                                            End Select

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    End If
                End If

                If Not validFlowMonSystem Then listOfApp_E_QA_Certs.RemoveAt(index)

            Next

            'Don't trust chronological sorting of File Collection
            'To handle an odd case of when two App E test summaries have the same end date-time, we must create another sorted list of 
            '   Date-times-as-keys and TestNumbers-as-values, based on original sorted list of Test Numbers-as-keys and test summaries-as-values
            Dim intermediateDTTestNumberSortedList As New SortedList(Of DateTime, String)
            For Each ts As String In listOfApp_E_QA_Certs.Keys
                ' Same uniqueness rule as in the other overload: equal EndDateTime_ values make
                ' Add throw ArgumentException.
                intermediateDTTestNumberSortedList.Add(listOfApp_E_QA_Certs(ts).EndDateTime_.GetValueOrDefault(), ts)
            Next
            index = intermediateDTTestNumberSortedList.Count - 1

            If index < 0 Then
                RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Developer, "BOD-0090", "No Appendix E Correlation data found in official data folder.")
                Return myDPA
            End If

            Dim currTestSummary As TestSummaryData = listOfApp_E_QA_Certs(intermediateDTTestNumberSortedList.Values(index))
            Do While (currTestSummary IsNot Nothing) AndAlso (currTestSummary.EndDateTime_.GetValueOrDefault() >= myDPA.EndDate)
                index -= 1

                If index >= 0 Then
                    currTestSummary = listOfApp_E_QA_Certs(intermediateDTTestNumberSortedList.Values(index))
                Else
                    currTestSummary = Nothing
                End If
            Loop

            Dim currDate As DateTime = myDPA.TimestampForIndex(myDPA.Count - 1)
            Do While (currTestSummary IsNot Nothing) AndAlso (CalendarRoutines.GetFirstDateInQuarter(currTestSummary.EndDateTime_.GetValueOrDefault()) <= myDPA.BeginDate)

                Do While (currDate >= myDPA.BeginDate) AndAlso (currDate >= currTestSummary.EndDateTime_.GetValueOrDefault())
                    myDPA.SetValue(currDate, currTestSummary)
                    currDate = currDate.AddHours(-1)
                Loop

                If currDate < myDPA.BeginDate Then Exit Do

                'see if you need to advance the test summary
                'A new test summary must be used if the data time would get the previous new summary
                '  when successively moved earlier 
                index -= 1

                If index >= 0 Then
                    currTestSummary = listOfApp_E_QA_Certs(intermediateDTTestNumberSortedList.Values(index))
                    If currTestSummary.EndDateTime_.GetValueOrDefault() >= currDate Then
                        RaiseMessage(SeverityLevel.Warning, UserDisplayLevel.Developer, "BOD-0091", String.Format("Appendix E Correlation test summary '{0}' has a completion date that conflicts with other tests.", currTestSummary.EndDateTime_.GetValueOrDefault()))
                    End If
                Else
                    currTestSummary = Nothing
                End If

            Loop

            Return myDPA

        End Function

#End Region

#Region "GetBiasFactorsDPAForQuarter"

        ''' <summary>
        ''' Fills an hourly DPA for the quarter with the overall bias adjustment factor of the RATA
        ''' for MID, stepping backwards through RATAs by end time as the Appendix E DPAs do.
        ''' </summary>
        Public Function GetBiasFactorsDPAForQuarter(ByVal anyDateInQtr As DateTime,
                                                       ByVal oris As Integer,
                                                       ByVal uspID As String,
                                                       ByVal MID As String) As DPA(Of TermiteDecimal)

            Dim currTestSummary As TestSummaryData
            Dim BiasFactor As TermiteDecimal

            Dim myDPA As New DPA(Of TermiteDecimal)("System Bias Factor: " & MID, CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr), Nothing)

            ' Only endTime is bounded, so RATAs from earlier quarters are included.
            Dim listOfBiasTests As SortedList(Of String, TestSummaryData) = GetTestSummarySortedList(oris,
                                                                                                          uspID,
                                                                                                          MID,
                                                                                                          "",
                                                                                                          TestTypeCodeType.RATA,
                                                                                                          CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQtr),
                                                                                                          QATestReturnOptions.ReturnAll)

            'Don't trust chronological sorting of File Collection
            'To handle an odd case of when two test summaries have the same end date-time, we must create another sorted list of 
            '   Date-times-as-keys and TestNumbers-as-values, based on original sorted list of Test Numbers-as-keys and test summaries-as-values
            Dim intermediateDTTestNumberSortedList As New SortedList(Of DateTime, String)
            For Each ts As String In listOfBiasTests.Keys
                ' A second RATA with the same EndDateTime_ makes Add throw ArgumentException.
                intermediateDTTestNumberSortedList.Add(listOfBiasTests(ts).EndDateTime_.GetValueOrDefault(), ts)
            Next

            currTestSummary = Nothing
            BiasFactor = New TermiteDecimal(0D)

            Dim index As Integer = intermediateDTTestNumberSortedList.Count - 1

            'There is NO RATA in the Official Data folder at all
            If index < 0 Then
                ' When there is no RATA at all, the DPA is returned with every hour unset.
                RaiseMessage(SeverityLevel.Info, "BOD-0125", "Unable to find any RATAs to determine Bias factors for '" & MID & "' in official data folder.")
                Return myDPA
            End If

            currTestSummary = listOfBiasTests(intermediateDTTestNumberSortedList.Values(index))
            ' Passes over RATAs ending at or after the DPA end.
            While (currTestSummary IsNot Nothing) AndAlso (currTestSummary.EndDateTime_.GetValueOrDefault() >= myDPA.EndDate)
                index -= 1

                If index >= 0 Then
                    currTestSummary = listOfBiasTests(intermediateDTTestNumberSortedList.Values(index))

                    'RATA Test Exists, but does not include any RATA Run XMLs in its Items list
                    If currTestSummary.Items.Count = 0 Then
                        RaiseMessage(SeverityLevel.Error, "BOD-0126", "RATA Test '" & currTestSummary.TestNumber & "' does not contain any RATA Data entries, unable to determine Bias factor.")
                    Else
                        ' Test summary contains child items
                        Dim rd As XmlQACert.RATAData = TryCast(currTestSummary.Items(0), XmlQACert.RATAData)
                        If (rd IsNot Nothing) Then
                            'Write new test's bias factor in DPA
                            BiasFactor = rd.OverallBiasAdjustmentFactor_
                        Else
                            'Error in casting child item to RATAData XML, cannot typecast
                            RaiseMessage(SeverityLevel.Severe, "BOD-0127", "Error in typecasting RATAData of RATA Test '" & currTestSummary.TestNumber & "', unable to determine Bias factor.")
                        End If

                        'RATA Test Exists, and contains multiple RATA Run XMLs in its Items list
                        If currTestSummary.Items.Count > 1 Then
                            ' Only the first item is read as RATAData; extra items are reported
                            ' and ignored.
                            RaiseMessage(SeverityLevel.Info, "BOD-0128", "RATA Test '" & currTestSummary.TestNumber & "' has multiple RATA Data entries, only first entry will be used.")
                        End If
                    End If
                Else
                    currTestSummary = Nothing
                End If
            End While

            If (currTestSummary IsNot Nothing) AndAlso (index = intermediateDTTestNumberSortedList.Count - 1) AndAlso (currTestSummary.Items.Count > 0) Then
                Dim firstRd As XmlQACert.RATAData = TryCast(currTestSummary.Items(0), XmlQACert.RATAData)
                If firstRd IsNot Nothing Then BiasFactor = firstRd.OverallBiasAdjustmentFactor_
            End If

            'Algorithm to loop backwards from the latest RATA to the earlier RATAs until the beginning of desired span
            Dim currDate As DateTime = myDPA.TimestampForIndex(myDPA.Count - 1)
            While (currTestSummary IsNot Nothing) AndAlso (CalendarRoutines.GetFirstDateInQuarter(currTestSummary.EndDateTime_.GetValueOrDefault()) <= myDPA.BeginDate)

                ' Every hour from the current position back to the RATA's end time gets the value
                ' held in BiasFactor.
                While (currDate >= myDPA.BeginDate) AndAlso (currDate >= currTestSummary.EndDateTime_.GetValueOrDefault())
                    myDPA.SetValue(currDate, BiasFactor)
                    currDate = currDate.AddHours(-1)
                End While

                If currDate < myDPA.BeginDate Then Exit While

                'see if you need to advance the test summary
                'A new test summary must be used if the data time would get the previous new summary when successively moved earlier 
                index -= 1

                If index >= 0 Then
                    currTestSummary = listOfBiasTests(intermediateDTTestNumberSortedList.Values(index))

                    'RATA Test Exists, but does not include any RATA Run XMLs in its Items list
                    If currTestSummary.Items.Count = 0 Then
                        RaiseMessage(SeverityLevel.Error, "BOD-0129", "RATA Test '" & currTestSummary.TestNumber & "' does not contain any RATA Data entries, unable to determine Bias factor.")
                        ' A RATA without runs puts Nothing in its hours instead of carrying over
                        ' the factor of a later RATA.
                        BiasFactor = Nothing
                    Else
                        'Test summary contains child items
                        Dim rd As XmlQACert.RATAData = TryCast(currTestSummary.Items(0), XmlQACert.RATAData)
                        If (rd IsNot Nothing) Then
                            'Write new test's bias factor in DPA
                            BiasFactor = rd.OverallBiasAdjustmentFactor_
                        Else
                            'Error in casting child item to RATAData XML, cannot typecast
                            RaiseMessage(SeverityLevel.Severe, "BOD-0130", "Error in typecasting RATAData of RATA Test '" & currTestSummary.TestNumber & "', unable to determine Bias factor.")
                            ' An item that is not RATAData also puts Nothing in this RATA's hours.
                            BiasFactor = Nothing
                        End If

                        'RATA Test Exists, and contains multiple RATA Run XMLs in its Items list
                        If currTestSummary.Items.Count > 1 Then
                            RaiseMessage(SeverityLevel.Info, "BOD-0131", "RATA Test '" & currTestSummary.TestNumber & "' has multiple RATA Data entries, only first entry will be used.")
                        End If
                    End If
                Else
                    currTestSummary = Nothing
                End If
            End While

            Return myDPA

        End Function

#End Region

        ''' <summary>
        ''' Returns the period a test applies to through startTime and endTime. When a required
        ''' field is missing, that side is left as the caller passed it and BOD-0070 is raised. A
        ''' type without a case also raises BOD-0069 first.
        ''' </summary>
        Private Sub SetStartEndTimesFromTest(ByVal test As TestSummaryData,
                                             ByRef startTime As DateTime,
                                             ByRef endTime As DateTime)

            Dim timeError As Boolean = False

            Select Case test.TestTypeCode
                ' Appendix E, flow-to-load check, fuel flow accuracy and bias tests are treated as
                ' a single instant at the end time.
                Case TestTypeCodeType.AppECorrelationTest
                    If test.EndDateTime_.HasValue Then
                        startTime = test.EndDateTime_.Value
                        endTime = test.EndDateTime_.Value
                    Else
                        timeError = True
                    End If

                Case TestTypeCodeType.FuelFlowtoLoadBaseline
                    If test.BeginDateHour_.HasValue Then
                        ' A baseline is placed at its begin hour.
                        startTime = test.BeginDateHour_
                        endTime = test.BeginDateHour_
                    Else
                        timeError = True
                    End If

                Case TestTypeCodeType.FuelFlowtoLoadCheck,
                     TestTypeCodeType.FuelFlowAccuracy,
                     TestTypeCodeType.BiasTest
                    If test.EndDateTime_.HasValue Then
                        startTime = test.EndDateTime_.Value
                        endTime = test.EndDateTime_.Value
                    Else
                        timeError = True
                    End If


                Case TestTypeCodeType.FuelFlowmeterAccuracyTest

                    'endDateTime is a required field, unless it's reported with quarter
                    If test.EndDateTime_.HasValue Then
                        startTime = test.EndDateTime_.Value
                        endTime = test.EndDateTime_.Value

                        ' Get the data time of the corresponding reinstallation data
                        Dim ffat As FuelFlowmeterAccuracyData = Nothing
                        Dim reinstallationDate As DateTime = DateTime.MinValue
                        Dim reinstallationHr As Integer = 0


                        ' Only the first item is examined for reinstallation data.
                        If test.Items.Count > 0 Then
                            ffat = TryCast(test.Items(0), FuelFlowmeterAccuracyData)
                        End If

                        If (ffat IsNot Nothing) AndAlso (DateTime.TryParse(ffat.ReinstallationDate, reinstallationDate)) Then
                            ' A missing or unparsable hour leaves reinstallationHr at 0, so the
                            ' reinstallation counts from the parsed date's own time. Example: a
                            ' date-only value with hour "14" gives 14:00 that day. If that is
                            ' after the test end, both times move to it.
                            Integer.TryParse(ffat.ReinstallationHour, reinstallationHr)
                            reinstallationDate = reinstallationDate.AddHours(CDbl(reinstallationHr))

                            ' If the reinstallation date time is later than the FF/AT date time
                            If reinstallationDate > endTime Then
                                startTime = reinstallationDate
                                endTime = reinstallationDate
                            End If
                        End If
                    Else
                        timeError = True
                    End If
                Case TestTypeCodeType.UnitDefaultTest, TestTypeCodeType.ProtocolGasVerification
                    If test.FirstDateInQuarter_.HasValue Then
                        startTime = test.FirstDateInQuarter_.Value
                        ' Unit default and protocol gas tests cover their whole quarter, from its
                        ' first date to its last date-time.
                        endTime = CalendarRoutines.GetLastDateTimeInQuarter(startTime)
                    Else
                        timeError = True
                    End If

                Case TestTypeCodeType.LinearityTest,
                    TestTypeCodeType.RATA

                    'Both BeginDateTime and EndDateTime are required fields on these test types

                    If test.BeginDateTime_.HasValue Then
                        ' Begin and end are set independently, so with only one field present the
                        ' other keeps the caller's value.
                        startTime = test.BeginDateTime_
                    Else
                        timeError = True
                    End If

                    If test.EndDateTime_.HasValue Then
                        endTime = test.EndDateTime_
                    Else
                        timeError = True
                    End If

                Case Else
                    RaiseMessage(SeverityLevel.Feedback, UserDisplayLevel.Developer, "BOD-0069", "Software is not prepared to parse time for test type '" & FirstEnumName(test.TestTypeCode) & "'.")
                    timeError = True
            End Select

            If timeError = True Then
                RaiseMessage(SeverityLevel.Error, UserDisplayLevel.Developer, "BOD-0070", "Test type '" & FirstEnumName(test.TestTypeCode) & "' required time field not found for test number '" & test.TestNumber & "'.")
            End If
        End Sub

#Region "ICollection Members"

        Public Sub Add(ByVal item As HistoryQACertFile) Implements System.Collections.Generic.ICollection(Of HistoryQACertFile).Add
            ' A duplicate Key makes SortedList.Add throw ArgumentException.
            mMySortedList.Add(item.Key, item)
        End Sub

        Public Sub Clear() Implements System.Collections.Generic.ICollection(Of HistoryQACertFile).Clear
            mMySortedList.Clear()
        End Sub

        Public Function Contains(ByVal item As HistoryQACertFile) As Boolean Implements System.Collections.Generic.ICollection(Of HistoryQACertFile).Contains
            ' Contains compares the stored values, while Remove matches only the Key.
            Return mMySortedList.Values.Contains(item)
        End Function

        Public Sub CopyTo(ByVal array() As HistoryQACertFile, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of HistoryQACertFile).CopyTo
            mMySortedList.Values.CopyTo(array, arrayIndex)
        End Sub

        Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of HistoryQACertFile).Count
            Get
                Return mMySortedList.Values.Count
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of HistoryQACertFile).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Function Remove(ByVal item As HistoryQACertFile) As Boolean Implements System.Collections.Generic.ICollection(Of HistoryQACertFile).Remove
            Return mMySortedList.Remove(item.Key)
        End Function

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of HistoryQACertFile) Implements System.Collections.Generic.IEnumerable(Of HistoryQACertFile).GetEnumerator
            ' Enumeration follows Key order, the same order in which the queries visit files.
            Return mMySortedList.Values.GetEnumerator
        End Function

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return mMySortedList.Values.GetEnumerator
        End Function

#End Region

    End Class
End Namespace
