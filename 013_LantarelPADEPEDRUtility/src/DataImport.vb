' Collects settings, numeric data arrays, linearity QA tests and hourly excess-opacity summaries
' through the DIWrapper and LTSMainWrapper arguments. Each public Import function starts with a
' similar guard: a missing argument, or a DIWrapper whose SetupIsOK is false, raises an error
' message and returns Nothing rather than an empty collection. Settings are read as named items
' for the selected site into string dictionaries, and numeric arrays are read per PID. Linearity
' tests are kept only when the ParseQATestXML functions can read their XML test info, and opacity
' occurrences are summarised per hour by SummarizeOpacityDPA. Every import reports progress as a 0
' to 100 percentage through the optional progress object and finishes at 100.
Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge

Friend Module DataImport
    ''' <summary>
    ''' Looks up fourteen fixed item names, one after another, for the site selected in di and keys
    ''' the result by the full item name, including its PaDEP: prefix. An item the lookup returns as
    ''' Nothing is left out of the dictionary, so callers must test ContainsKey rather than expect
    ''' every key. Progress advances by 7 after each item, so the thirteenth item reports 91 and the
    ''' last one jumps to 100.
    ''' </summary>
    Public Function Import_Settings_General(ByVal lu As LTSMainWrapper, ByVal di As DIWrapper, Optional ByVal progress As IProgress = Nothing) As System.Collections.Generic.Dictionary(Of String, String)
        If lu Is Nothing OrElse di Is Nothing OrElse Not di.SetupIsOK Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0001", "Unable to import settings without lookup wrapper or DI.")
            Return Nothing
        Else
            Dim result As New Dictionary(Of String, String)
            Dim LTSI As LTSItemRecord = Nothing
            Dim LTSItemName As String = ""
            Dim siteID As String = di.SelectedDahs_SiteID

            If progress IsNot Nothing Then
                progress.UpdateProgress(0, 100, "Importing General Settings...")
            End If

            LTSItemName = "PaDEP:FirstName"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                ' Add throws on a repeated key; that cannot happen here because every item name in
                ' this method differs.
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(7, 100)
            End If

            LTSItemName = "PaDEP:MiddleInitial"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(14, 100)
            End If

            LTSItemName = "PaDEP:LastName"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(21, 100)
            End If

            LTSItemName = "PaDEP:Title"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(28, 100)
            End If

            LTSItemName = "PaDEP:CompanyName"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(35, 100)
            End If

            LTSItemName = "PaDEP:Salutation"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(42, 100)
            End If

            LTSItemName = "PaDEP:StreetLine1"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(49, 100)
            End If

            LTSItemName = "PaDEP:StreetLine2"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(56, 100)
            End If

            LTSItemName = "PaDEP:City"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(63, 100)
            End If

            LTSItemName = "PaDEP:StateCode"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(70, 100)
            End If

            LTSItemName = "PaDEP:ZipCode"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(77, 100)
            End If

            LTSItemName = "PaDEP:PhoneNumber"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(84, 100)
            End If

            LTSItemName = "PaDEP:FaxNumber"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(91, 100)
            End If

            LTSItemName = "PaDEP:Email"
            LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
            If LTSI IsNot Nothing Then
                result.Add(LTSItemName, LTSI.ItemValue)
            End If

            If progress IsNot Nothing Then
                progress.UpdateProgress(100, 100)
            End If

            'Clean up memory
            LTSI = Nothing

            ' The dictionary can be empty when the site has none of these items, which callers can
            ' tell apart from the Nothing returned when the precondition fails.
            Return result
        End If
    End Function

    ''' <summary>
    ''' Builds one item name per entry of resultCodeDescriptions by putting "PaDEP:PDF " in front of
    ''' it, then returns the values found for the selected site. A repeated description is looked up
    ''' again, but only the first value is kept. An empty list reports 0 and then 100 and returns an
    ''' empty dictionary.
    ''' </summary>
    Public Function Import_Settings_ResultCodes(ByVal lu As LTSMainWrapper, ByVal di As DIWrapper, ByVal resultCodeDescriptions As List(Of String), Optional ByVal progress As IProgress = Nothing) As Dictionary(Of String, String)
        If lu Is Nothing OrElse di Is Nothing OrElse Not di.SetupIsOK Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0002", "Unable to import settings without lookup wrapper or DI.")
            Return Nothing
        Else
            Dim result As New Dictionary(Of String, String)
            Dim LTSI As LTSItemRecord = Nothing
            Dim LTSItemName As String = ""
            Dim siteID As String = di.SelectedDahs_SiteID
            Dim i As Integer = 0

            If progress IsNot Nothing Then
                progress.UpdateProgress(0, 100, "Importing Emission Result Code Settings...")
            End If

            For i = 0 To resultCodeDescriptions.Count - 1
                If progress IsNot Nothing Then
                    ' Reports the share done before item i. With 8 descriptions, i = 3 gives 300 /
                    ' 8 = 37.5, which CInt rounds to the even value 38.
                    progress.UpdateProgress(CInt((i * 100) / resultCodeDescriptions.Count), 100)
                End If
                ' The space after PDF is part of the key, so a description X is looked up as
                ' "PaDEP:PDF X".
                LTSItemName = "PaDEP:PDF " & resultCodeDescriptions(i)
                LTSI = lu.GetSingleItem(siteID, LTSItemName, False, "")
                If LTSI IsNot Nothing AndAlso Not result.ContainsKey(LTSItemName) Then
                    result.Add(LTSItemName, LTSI.ItemValue)
                End If
            Next

            If progress IsNot Nothing Then
                progress.UpdateProgress(100, 100)
            End If

            'Clean up memory
            LTSI = Nothing

            Return result
        End If
    End Function

    ''' <summary>
    ''' For each PID, retrieves retrievalCount consecutive intervals of intervalDef starting at
    ''' periodStart, labels each array with the PID's string form, and collects the arrays in a
    ''' DPADictionary keyed by each array's own Key. It also refuses to run when intervalDef is
    ''' Nothing, although the message mentions only the PID list and DI.
    ''' </summary>
    Public Function Import_NumericMCDPAs(ByVal pids As List(Of Integer), ByVal di As DIWrapper, ByVal periodStart As Date, ByVal intervalDef As TimeInterval, ByVal retrievalCount As Integer, Optional ByVal progress As IProgress = Nothing) As DPADictionary
        If pids Is Nothing OrElse di Is Nothing OrElse Not di.SetupIsOK OrElse intervalDef Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0003", "Unable to import DPAs without PID list or DI.")
            Return Nothing
        Else
            Dim dpas As New DPADictionary
            Dim dpa As DPANumeric(Of TermiteDecimalMC) = Nothing

            ' The flush runs once, before the first retrieval and not between PIDs, so every array
            ' in this call is read after the same flush.
            di.Params_FlushCache()

            If progress IsNot Nothing Then
                progress.UpdateProgress(0, 100, "Importing Data...")
            End If

            For i As Integer = 0 To pids.Count - 1
                If progress IsNot Nothing Then
                    progress.UpdateProgress(CInt((i * 100) / pids.Count), 100)
                End If
                dpa = di.Param_GetDPA_TermiteDecimalMC(pids(i), periodStart, retrievalCount, intervalDef, PIDFunctions.PIDToStr(pids(i)))
                ' When two arrays share a Key, the first one retrieved is kept and the later one
                ' is dropped without a message.
                If Not dpas.ContainsKey(dpa.Key) Then
                    dpas.Add(dpa.Key, dpa)
                End If
            Next

            If progress IsNot Nothing Then
                progress.UpdateProgress(100, 100)
            End If

            Return dpas
        End If
    End Function

    ''' <summary>
    ''' The member names are compared with the trimmed GasLevel text of each injection, so renaming
    ''' LOW, MID or HIGH changes which injections match. Import_Linearities loops over all three
    ''' members and requires complete data at every level.
    ''' </summary>
    Public Enum LinearityInjLevelEnum
        LOW = 0
        MID = 1
        HIGH = 2
    End Enum

    ''' <summary>
    ''' For each PID, fetches the QA tests in the window for the PID's viCALID special value. It
    ''' keeps a test only when the completion time parsed from its XML falls within [periodStart,
    ''' periodEnd] and its reference and response averages exist at all three levels. Accepted tests
    ''' are filed in a three-level tree: PID, then calendar day of completion, then the exact
    ''' completion time in a SortedList, so tests within a day come back in time order. A PID with
    ''' no accepted test gets no entry.
    ''' </summary>
    Public Function Import_Linearities(ByVal pids As List(Of Integer), ByVal di As DIWrapper, ByVal periodStart As Date, ByVal periodEnd As Date, Optional ByVal progress As IProgress = Nothing) As Dictionary(Of Integer, Dictionary(Of Date, SortedList(Of Date, QARecordWrapper)))
        If pids Is Nothing OrElse di Is Nothing OrElse Not di.SetupIsOK Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0004", "Unable to import Linearities without PID list or DI.")
            Return Nothing
        Else
            Dim result As New Dictionary(Of Integer, Dictionary(Of Date, SortedList(Of Date, QARecordWrapper)))
            Dim i, n As Integer
            Dim pid As Integer
            Dim pidList As List(Of Integer)
            Dim calID As String
            Dim qaTestList As List(Of QARecordWrapper)
            Dim completeTime As Nullable(Of Date)
            Dim checkCompleteTime As Boolean

            If progress IsNot Nothing Then
                progress.UpdateProgress(0, 100, "Importing Linearities...")
            End If

            n = pids.Count
            For i = 0 To n - 1
                If progress IsNot Nothing Then
                    progress.UpdateProgress(CInt((i * 100) / n), 100)
                End If

                pid = pids(i)

                pidList = New List(Of Integer)
                pidList.Add(pid)
                calID = di.Param_GetSpecialValue_String(pid, SpecialValueIntegerEnum.viCALID)
                'Get all linearity tests completing in our time window, regardless
                'of test status (for non-passing details)
                qaTestList = di.GetQATests(periodStart, periodEnd, calID, Nothing, pidList, "", "", "")
                pidList.Clear()
                pidList = Nothing

                If qaTestList IsNot Nothing AndAlso qaTestList.Count > 0 Then
                    For Each qaRec As QARecordWrapper In qaTestList
                        'Get test completion date/time
                        completeTime = ParseQATestXML_Linearity_CompletionDateTime(qaRec.TestInfo, qaRec.QAStartTime)
                        ' The test start time serves as the basis day for time-only injection
                        ' stamps. Both ends of the window are inclusive, and a test with no
                        ' parsable stamp has no value, so it fails this check.
                        checkCompleteTime = (completeTime.HasValue AndAlso _
                                             completeTime.Value >= periodStart AndAlso _
                                             completeTime.Value <= periodEnd)

                        If checkCompleteTime Then
                            'Get average values for calculations
                            For Each level As LinearityInjLevelEnum In [Enum].GetValues(GetType(LinearityInjLevelEnum))
                                ' checkCompleteTime is reused here as the overall validity flag.
                                ' Because AndAlso skips the parsers once the flag is False, a
                                ' failing test raises count messages only for the first level that
                                ' fails. For example, LOW and MID with 3 injections each but HIGH
                                ' with 2 makes the flag False at HIGH's reference average, and
                                ' HIGH's response average is never parsed.
                                checkCompleteTime = checkCompleteTime AndAlso (ParseQATestXML_Linearity_ReferenceAverage(level, qaRec.TestInfo, qaRec.TestType) IsNot Nothing)
                                checkCompleteTime = checkCompleteTime AndAlso (ParseQATestXML_Linearity_ResponseAverage(level, qaRec.TestInfo, qaRec.TestType) IsNot Nothing)
                            Next
                        End If

                        If checkCompleteTime Then
                            Dim qaDate As Date
                            Dim treeByPID As Dictionary(Of Date, SortedList(Of Date, QARecordWrapper)) = Nothing
                            Dim treeByDay As SortedList(Of Date, QARecordWrapper) = Nothing

                            If Not result.ContainsKey(pid) Then
                                treeByPID = New Dictionary(Of Date, SortedList(Of Date, QARecordWrapper))
                                result.Add(pid, treeByPID)
                            Else
                                treeByPID = result(pid)
                            End If

                            ' Days are keyed by the date part of the completion time. A test
                            ' completing at 14:30 lands under that day's midnight key and then
                            ' under the exact 14:30 time inside it.
                            qaDate = completeTime.Value.Date

                            If Not treeByPID.ContainsKey(qaDate) Then
                                treeByDay = New SortedList(Of Date, QARecordWrapper)
                                treeByPID.Add(qaDate, treeByDay)
                            Else
                                treeByDay = treeByPID(qaDate)
                                ' Two tests for one PID with exactly the same completion time
                                ' cannot both be kept. The one met first in qaTestList stays, and
                                ' the later one only raises an error message.
                                If treeByDay.ContainsKey(completeTime.Value) Then
                                    MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0005", String.Format("Ignoring duplicate QA test completing on {0}.", completeTime.Value.ToString))
                                    treeByDay = Nothing
                                End If
                            End If

                            If treeByDay IsNot Nothing Then
                                treeByDay.Add(completeTime.Value, qaRec)
                            End If
                        Else
                            ' A rejected test is reported only at Info level. When no completion
                            ' time could be parsed, the message shows Date.MinValue as the time.
                            MessageRaising.RaiseMessage(SeverityLevel.Info, "PADEP-0006", String.Format("Ignoring QA test on {0} because test is not a valid test.", completeTime.GetValueOrDefault.ToString))
                        End If
                    Next
                End If
            Next

            If progress IsNot Nothing Then
                progress.UpdateProgress(100, 100)
            End If

            Return result
        End If
    End Function

    ''' <summary>
    ''' Returns the latest time found among the BasisTStamp, StartTime and EndTime children of every
    ''' top-level Injection element in the XML fragment. It returns Nothing when no value parses or
    ''' the XML fails to load. Text that is not a valid date is skipped rather than failing the
    ''' whole parse.
    ''' </summary>
    Public Function ParseQATestXML_Linearity_CompletionDateTime(ByVal xml As String, Optional ByVal basisDate As Nullable(Of Date) = Nothing) As Nullable(Of Date)
        'See if we have a set of tags in a root "ZZZZZ" tag.  
        'We put the info into its own xml document so we dont further stomp on tags...
        Dim tempXML As String = "<ZZZZZ>" & xml & "</ZZZZZ>"
        ' The wrapping root lets a fragment with several sibling Injection elements load as one
        ' document, because LoadXml needs a single root. SelectNodes("Injection") then finds only
        ' the direct children of that root.
        Dim doc As New System.Xml.XmlDocument
        Dim nList As System.Xml.XmlNodeList
        Dim node, node2 As System.Xml.XmlNode
        Dim parsedVal As Date = Date.MinValue

        Try
            doc.LoadXml(tempXML)
            nList = doc.DocumentElement.SelectNodes("Injection")
            For Each node In nList
                For Each node2 In node.ChildNodes
                    If node2.Name = "BasisTStamp" OrElse node2.Name = "StartTime" OrElse node2.Name = "EndTime" Then
                        Dim tmpDateTime As DateTime
                        ' DateTime.TryParse fills a missing date with the current date, so without
                        ' the step below a time-only value such as 08:45 would be dated today.
                        If DateTime.TryParse(node2.InnerXml, tmpDateTime) Then
                            'This happens for StartTime/EndTime tags because they are basically defined
                            'in minutes from midnight.  You'd have to know the day of the test run to
                            'get the right date...as a workaround, assume that it's the same day as the
                            'test was run.
                            If DateValue(node2.InnerXml) = Date.MinValue AndAlso basisDate.HasValue Then
                                ' DateValue returns Date.MinValue for a time-only string, which is
                                ' how those values are recognised. They are moved onto the basis
                                ' day with the hour and minute kept and the seconds set to zero.
                                ' For example, StartTime 08:15 and EndTime 08:45 on basis day D
                                ' give D at 08:45. Without a basis date, the time-only value keeps
                                ' the current date from TryParse.
                                tmpDateTime = New DateTime(basisDate.Value.Year, basisDate.Value.Month, basisDate.Value.Day, tmpDateTime.Hour, tmpDateTime.Minute, 0)
                            End If

                            If tmpDateTime > parsedVal Then
                                parsedVal = tmpDateTime
                            End If
                        End If
                    End If
                Next
            Next

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0007", String.Format("Error in determining Linearity injection times: {0}.", ex.Message))
            Return Nothing
        End Try

        ' parsedVal starts at Date.MinValue and only ever grows, so it still equals MinValue
        ' exactly when no stamp was taken.
        If parsedVal = Date.MinValue Then
            Return Nothing
        Else
            Return parsedVal
        End If
    End Function

    ''' <summary>
    ''' Averages the MeasValue of every Injection whose trimmed GasLevel text equals the name of
    ''' injLevel. The average is returned only when the number of parsed values equals the count the
    ''' test type expects. For example, a C5LINEARITY test with MID values 10, 11 and 12 returns 11;
    ''' with only two MID injections, or with one whose MeasValue fails to parse, it raises an error
    ''' and returns Nothing.
    ''' </summary>
    Public Function ParseQATestXML_Linearity_ResponseAverage(ByVal injLevel As LinearityInjLevelEnum, ByVal xml As String, ByVal testType As String) As Nullable(Of Decimal)
        'See if we have a set of tags in a root "ZZZZZ" tag.  
        'We put the info into its own xml document so we dont further stomp on tags...
        Dim tempXML As String = "<ZZZZZ>" & xml & "</ZZZZZ>"
        Dim doc As New System.Xml.XmlDocument
        Dim nList As System.Xml.XmlNodeList
        Dim node, node2, node3 As System.Xml.XmlNode
        Dim parsedVal As Decimal
        Dim sum As Decimal = CDec(0)
        Dim count As Integer = 0
        Dim expectedCount As Integer = 3 'punt

        ' The two linearity types expect 3 injections per level and the two opacity types expect
        ' 5. Any other type keeps 3 after an Info message, so it still produces an average when
        ' exactly three injections match.
        If testType = "C5LINEARITY" OrElse testType = "C5PADEPLINEARITY" Then
            expectedCount = 3
        ElseIf testType = "C5PADEPOPACITY" OrElse testType = "C5PS1OPACITY" Then
            expectedCount = 5
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Info, "PADEP-0008", String.Format("Unhandled test type {0}.", testType))
        End If

        Try
            doc.LoadXml(tempXML)
            nList = doc.DocumentElement.SelectNodes("Injection")
            For Each node In nList
                node2 = node.SelectSingleNode("GasLevel")
                ' A missing GasLevel or MeasValue element, or text that Decimal.TryParse rejects,
                ' leaves that injection out of the count instead of raising an error.
                If node2 IsNot Nothing AndAlso node2.InnerXml.Trim = injLevel.ToString Then
                    node3 = node.SelectSingleNode("MeasValue")
                    If node3 IsNot Nothing AndAlso Decimal.TryParse(node3.InnerXml, parsedVal) Then
                        count += 1
                        sum += parsedVal
                    End If
                End If
            Next

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0009", String.Format("Error in determining QA test measured values: {0}.", ex.Message))
            Return Nothing
        End Try

        ' Because expectedCount is always 3 or 5, requiring count = expectedCount also keeps the
        ' division from running with a count of zero.
        If count = expectedCount Then
            Return sum / count
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0010", String.Format("Invalid injection count of {0} for QA test type {1}.", count, testType))
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Uses the same level filter and injection-count rule as
    ''' ParseQATestXML_Linearity_ResponseAverage, but averages the RefValue element and raises its
    ''' own message codes. Import_Linearities calls it before the response average at each level.
    ''' </summary>
    Public Function ParseQATestXML_Linearity_ReferenceAverage(ByVal injLevel As LinearityInjLevelEnum, ByVal xml As String, ByVal testType As String) As Nullable(Of Decimal)
        'See if we have a set of tags in a root "ZZZZZ" tag.  
        'We put the info into its own xml document so we dont further stomp on tags...
        Dim tempXML As String = "<ZZZZZ>" & xml & "</ZZZZZ>"
        Dim doc As New System.Xml.XmlDocument
        Dim nList As System.Xml.XmlNodeList
        Dim node, node2, node3 As System.Xml.XmlNode
        Dim parsedVal As Decimal
        Dim sum As Decimal = CDec(0)
        Dim count As Integer = 0
        Dim expectedCount As Integer = 3 'punt

        If testType = "C5LINEARITY" OrElse testType = "C5PADEPLINEARITY" Then
            expectedCount = 3
        ElseIf testType = "C5PADEPOPACITY" OrElse testType = "C5PS1OPACITY" Then
            expectedCount = 5
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Info, "PADEP-0011", String.Format("Unhandled test type {0}.", testType))
        End If

        Try
            doc.LoadXml(tempXML)
            nList = doc.DocumentElement.SelectNodes("Injection")
            For Each node In nList
                node2 = node.SelectSingleNode("GasLevel")
                If node2 IsNot Nothing AndAlso node2.InnerXml.Trim = injLevel.ToString Then
                    node3 = node.SelectSingleNode("RefValue")
                    If node3 IsNot Nothing AndAlso Decimal.TryParse(node3.InnerXml, parsedVal) Then
                        count += 1
                        sum += parsedVal
                    End If
                End If
            Next

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0012", String.Format("Error in determining QA test reference values: {0}.", ex.Message))
            Return Nothing
        End Try

        If count = expectedCount Then
            Return sum / count
        Else
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0013", String.Format("Invalid injection count of {0} for QA test type {1}.", count, testType))
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Per-hour summary that SummarizeOpacityDPA builds from the hour's qualifying one-minute
    ''' values. Both counts are counts of minutes, not of occurrences.
    ''' </summary>
    Public Class OpacityExcessEmissionData
        ''' <summary>
        ''' Minutes with a value of at least 20 but below 60.
        ''' </summary>
        Public IncidentCountAboveStandard1BelowStandard2 As Integer
        ''' <summary>
        ''' Minutes with a value of 60 or more.
        ''' </summary>
        Public IncidentCountAboveStandard2 As Integer
        Public Highest1MinAverage As Decimal
        ''' <summary>
        ''' Fourth largest qualifying value, or the smallest one when three or fewer minutes
        ''' qualify.
        ''' </summary>
        Public FourthHighest1MinAverage As Decimal
    End Class

    ''' <summary>
    ''' Each key of occPIDs is a PID whose occurrences are fetched for the window. Its value is the
    ''' PID whose one-minute data is summarised for the hours in which those occurrences fall. The
    ''' result maps each key to its hours in ascending order. Several occurrences in one hour
    ''' produce a single entry, and a key with no occurrences gets no entry.
    ''' </summary>
    Public Function Import_ExcessOpacity(ByVal occPIDs As Dictionary(Of Integer, Integer), ByVal di As DIWrapper, ByVal periodStart As Date, ByVal periodEnd As Date, Optional ByVal progress As IProgress = Nothing) As Dictionary(Of Integer, SortedDictionary(Of Date, OpacityExcessEmissionData))
        If occPIDs Is Nothing OrElse di Is Nothing OrElse Not di.SetupIsOK Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0014", "Unable to import opacity excess emission data without PID dictionary or DI.")
            Return Nothing
        Else
            Dim result As New Dictionary(Of Integer, SortedDictionary(Of Date, OpacityExcessEmissionData))
            Dim n, occPIDCount As Integer
            Dim occPID As Integer
            Dim occPIDList As List(Of Integer)
            Dim occurrences As List(Of OccurrenceRecordWrapper)

            If progress IsNot Nothing Then
                progress.UpdateProgress(0, 100, "Importing Opacity Excess Emission Data...")
            End If

            n = 0
            ' n counts the keys processed and is used only for the progress percentage, because
            ' For Each supplies no index.
            occPIDCount = occPIDs.Keys.Count
            For Each occPID In occPIDs.Keys
                If progress IsNot Nothing Then
                    progress.UpdateProgress(CInt((n * 100) / occPIDCount), 100)
                End If

                'Get the list of qualifying excess opacity incidents from the occurrence engine
                occPIDList = New List(Of Integer)
                occPIDList.Add(occPID)
                occurrences = di.GetOccurrences(periodStart, periodEnd, False, True, OccurrenceExclusionRetrievalOptions.BothInclusionAndExclusion, False, occPIDList)
                occPIDList.Clear()
                occPIDList = Nothing

                If occurrences IsNot Nothing AndAlso occurrences.Count > 0 Then
                    For Each occRec As OccurrenceRecordWrapper In occurrences
                        ' Truncating the timestamp to the hour makes occurrences at 10:05 and
                        ' 10:40 both map to 10:00, so only the first of them triggers a data read.
                        ' The OrElse test below checks for the outer key before indexing
                        ' result(occPID), so a key that has not been added yet is never indexed.
                        Dim occDate As Date
                        With occRec.TStamp
                            occDate = New Date(.Year, .Month, .Day, .Hour, 0, 0)
                        End With

                        'See if we already have the hour in our result set, just in case.
                        If Not result.ContainsKey(occPID) OrElse Not result(occPID).ContainsKey(occDate) Then
                            'Need to create result for this hour
                            If Not result.ContainsKey(occPID) Then
                                result.Add(occPID, New SortedDictionary(Of Date, OpacityExcessEmissionData))
                            End If

                            'Grab the minutes for the hour from the minutesAverage table.
                            Dim dpa As DPANumeric(Of TermiteDecimalMC) = di.Param_GetDPA_TermiteDecimalMC(occPIDs(occPID), occDate, 60, New TimeInterval(1, DateInterval.Minute), PIDFunctions.PIDToStr(occPIDs(occPID)))
                            ' Reads 60 one-minute values from the mapped PID, starting at the top
                            ' of the hour. If none qualify, SummarizeOpacityDPA returns Nothing
                            ' and the hour is still stored holding Nothing, so readers of the
                            ' result must allow for it.
                            result(occPID).Add(occDate, SummarizeOpacityDPA(dpa))
                        End If
                    Next
                End If

                n += 1
            Next

            If progress IsNot Nothing Then
                progress.UpdateProgress(100, 100)
            End If

            Return result
        End If
    End Function
    ''' <summary>
    ''' Keeps the minutes that have a value and pass MCFunctions.IsMCGoodAndNotSubstituted, sorts
    ''' them, and derives the highest and fourth-highest values and the two threshold counts. For
    ''' example, qualifying values 5, 22, 30, 61 and 70 give a highest of 70, a fourth highest of
    ''' 22, two minutes at or above 60, and two minutes from 20 up to 60.
    ''' </summary>
    Private Function SummarizeOpacityDPA(ByVal dpa As DPANumeric(Of TermiteDecimalMC)) As OpacityExcessEmissionData
        Dim data As New OpacityExcessEmissionData
        Dim i As Integer
        Dim vmc As TermiteDecimalMC
        Dim cleanCombusting As New List(Of TermiteDecimalMC)

        For i = 0 To dpa.Count - 1
            vmc = dpa.GetVMC_DecimalMC(i)
            If vmc.HasValue AndAlso MCFunctions.IsMCGoodAndNotSubstituted(vmc.MC) Then
                cleanCombusting.Add(vmc)
            End If
        Next

        ' An hour with no qualifying minutes raises an error tagged with the array's BeginDate and
        ' yields Nothing instead of a zeroed summary.
        If cleanCombusting.Count = 0 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0015", "There are no combusting minutes indicated for the hour.", New String() {"Date=" & dpa.BeginDate.ToString})
            Return Nothing
        Else
            ' The indexing below treats the sorted list as ascending, so the highest value sits at
            ' count - 1 and the fourth highest at count - 4.
            cleanCombusting.Sort()
            Dim count As Integer = cleanCombusting.Count
            data.Highest1MinAverage = cleanCombusting(count - 1).Value
            ' With three or fewer minutes there is no fourth highest, so the smallest qualifying
            ' value is used instead; with a single minute, both fields hold the same value.
            If count > 3 Then
                data.FourthHighest1MinAverage = cleanCombusting(count - 4).Value
            Else
                data.FourthHighest1MinAverage = cleanCombusting(0).Value
            End If

            data.IncidentCountAboveStandard2 = 0
            data.IncidentCountAboveStandard1BelowStandard2 = 0

            ' The walk goes down from the highest value, and the first minute below 20 ends the
            ' loop because every remaining minute is no larger. In the example above, 70 and 61
            ' count toward the upper band, 30 and 22 toward the lower band, and 5 stops the walk.
            For i = count - 1 To 0 Step -1
                vmc = cleanCombusting(i)
                If vmc.Value >= 60 Then
                    data.IncidentCountAboveStandard2 += 1
                ElseIf vmc.Value >= 20 Then
                    data.IncidentCountAboveStandard1BelowStandard2 += 1
                Else
                    Exit For
                End If
            Next

            Return data
        End If
    End Function
End Module
