Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge

''' <summary>
''' Loads one approval's data for a report month from the DAHS: the values of every report, MC
''' and availability PID, the stored data points whose XValue holds the user's AER edits, the
''' station status process codes, the downtime and exceedance occurrences, each station's
''' operation flagging for every interval it reports, and the monthly availability.
''' </summary>
Public Module AERDataImport

    Public Class AERData

        Public Enum IntervalOperationDurationEnum
            Off
            PartialOn
            CompleteOn
        End Enum

        ''' <summary>
        ''' How much of an interval the station operated, and the interval's combined process code.
        ''' </summary>
        Public Structure IntervalOperationalStatus
            Public Duration As IntervalOperationDurationEnum
            Public PC As PCFunctions.PCEnum
        End Structure

        ''' <summary>Values by PID, one per interval of the month.</summary>
        Public ReadOnly PIDData As New Dictionary(Of Integer, DPANumeric(Of TermiteDecimalMC))
        ''' <summary>Stored data points by PID; Nothing where the DAHS holds none.</summary>
        Public ReadOnly DataPointData As New Dictionary(Of Integer, DPA(Of DataPointBasic_AERData))
        ''' <summary>Process codes by station status PID.</summary>
        Public ReadOnly StationStatusPCData As New Dictionary(Of Integer, DPA(Of PCFunctions.PCEnum))
        ''' <summary>Occurrences by occurrence PID and start time.</summary>
        Public ReadOnly OccurrenceData As New Dictionary(Of Integer, Dictionary(Of Date, OccurrenceRecordWrapper))
        ''' <summary>Percent of the month's operating intervals with valid data, by report PID.</summary>
        Public ReadOnly Availability As New Dictionary(Of Integer, TermiteDecimalMC)
        ''' <summary>Operation flagging by station ID and interval.</summary>
        Public ReadOnly IntervalOperationFlagging As New Dictionary(Of Integer, Dictionary(Of AERReportDefs.AERTable3Enum, DPA(Of IntervalOperationalStatus)))
    End Class

    ''' <summary>
    ''' A stored data point with the AER fields of its XValue, kept there as the attributes of an
    ''' AER element. A field set to an empty text is removed.
    ''' </summary>
    Public Class DataPointBasic_AERData

        <Flags()> Public Enum AERXValueFieldsEnum
            Comment = 1
            AnalyzerCode = 2
            DataQualityFlag = 4
            ERCCallReference = 8
        End Enum

        Private Const cAERElement As String = "AER"
        Private mDataPointBasic As DataPointBasicWrapper
        ''' <summary>The XValue while no data point is attached.</summary>
        Private mXValueXML As String = ""

        Public Sub New(ByVal dpb As DataPointBasicWrapper)
            mDataPointBasic = dpb
        End Sub

        Public ReadOnly Property DataPointBasic As DataPointBasicWrapper
            Get
                Return mDataPointBasic
            End Get
        End Property

        Private Function XValueRoot() As XElement
            Dim xml As String = If(mDataPointBasic Is Nothing, mXValueXML, mDataPointBasic.XValueXML)
            If Not String.IsNullOrEmpty(xml) Then
                Try
                    Return XElement.Parse(xml)
                Catch ex As System.Xml.XmlException
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "AER-0076", "Unreadable XValue is replaced.", ex.Message)
                End Try
            End If
            Return New XElement("XValue")
        End Function

        ''' <summary>The fields the XValue holds.</summary>
        Public ReadOnly Property XValueAERFlagging As AERXValueFieldsEnum
            Get
                Dim flags As AERXValueFieldsEnum = 0
                Dim aer As XElement = XValueRoot().Element(cAERElement)
                If aer IsNot Nothing Then
                    For Each field As AERXValueFieldsEnum In [Enum].GetValues(GetType(AERXValueFieldsEnum))
                        If aer.Attribute(field.ToString) IsNot Nothing Then flags = flags Or field
                    Next
                End If
                Return flags
            End Get
        End Property

        Default Public Property Item(ByVal field As AERXValueFieldsEnum) As String
            Get
                Dim aer As XElement = XValueRoot().Element(cAERElement)
                If aer Is Nothing OrElse aer.Attribute(field.ToString) Is Nothing Then Return ""
                Return aer.Attribute(field.ToString).Value
            End Get
            Set(ByVal value As String)
                Dim root As XElement = XValueRoot()
                If root.Element(cAERElement) Is Nothing Then root.Add(New XElement(cAERElement))
                root.Element(cAERElement).SetAttributeValue(field.ToString, If(String.IsNullOrEmpty(value), Nothing, value))
                Dim xml As String = root.ToString(SaveOptions.DisableFormatting)
                If mDataPointBasic Is Nothing Then mXValueXML = xml Else mDataPointBasic.XValueXML = xml
            End Set
        End Property

        Public Property XValue(ByVal field As AERXValueFieldsEnum) As String
            Get
                Return Me(field)
            End Get
            Set(ByVal value As String)
                Me(field) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The start of each run of equal process codes, with the run's code.
    ''' </summary>
    Public Function SummarizePCRuns(ByVal pcs As DPA(Of PCFunctions.PCEnum)) As SortedList(Of Date, PCFunctions.PCEnum)
        Dim runs As New SortedList(Of Date, PCFunctions.PCEnum)
        For i As Integer = 0 To pcs.Count - 1
            If i = 0 OrElse pcs.GetValue(i) <> pcs.GetValue(i - 1) Then
                runs.Add(pcs.TimestampForIndex(i), pcs.GetValue(i))
            End If
        Next
        Return runs
    End Function

    ''' <summary>
    ''' Loads the data of the approval's stations for the month holding month. Nothing without a
    ''' DI that is set up or without a configuration.
    ''' </summary>
    Public Function LoadData(ByVal di As DIWrapper, ByVal approvalCfg As AERConfigDefs.AERApprovalConfigurationDictionary, ByVal month As Date, ByVal progress As IProgress) As AERData
        If di Is Nothing OrElse Not di.SetupIsOK OrElse approvalCfg Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "AER-0077", "Unable to load AER data without DI or configuration.")
            Return Nothing
        End If
        Const intv As AERConfigDefs.AERConfigItem.ReportingTypeEnum = AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting
        Const avail As AERConfigDefs.AERConfigItem.ReportingTypeEnum = AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting
        Dim first As New Date(month.Year, month.Month, 1)
        Dim data As New AERData
        Dim stations As New List(Of AERConfigDefs.AERStationConfiguration)(approvalCfg.Stations)
        di.Params_FlushCache()

        For n As Integer = 0 To stations.Count - 1
            If progress IsNot Nothing Then progress.UpdateProgress(n, stations.Count, "Loading Data...")
            Dim ss As AERConfigDefs.AERConfigItem = stations(n).StationStatusDefinition
            Dim flagging As Dictionary(Of AERReportDefs.AERTable3Enum, DPA(Of AERData.IntervalOperationalStatus)) = Nothing
            If ss IsNot Nothing AndAlso ss.PID(intv) <> 0 Then
                Dim statusPID As Integer = ss.PID(intv)
                Dim values As DPANumeric(Of TermiteDecimalMC) = LoadValues(di, statusPID, ss.CedarIntervalDefinition(intv), first)
                If values IsNot Nothing Then
                    ' The status value is the process code, also in the database's 3-digit form.
                    Dim pcs As New DPA(Of PCFunctions.PCEnum)(PIDToStr(statusPID), first, values.Count, values.Interval)
                    For i As Integer = 0 To values.Count - 1
                        Dim vmc As TermiteDecimalMC = values.GetVMC_DecimalMC(i)
                        pcs.SetValue(i, If(vmc.HasValue, CType(CInt(vmc.Value) Mod CInt(PCFunctions.PCEnum.PC_HDROffset), PCFunctions.PCEnum), PCFunctions.PCEnum.NodataError))
                    Next
                    data.StationStatusPCData(statusPID) = pcs
                    flagging = New Dictionary(Of AERReportDefs.AERTable3Enum, DPA(Of AERData.IntervalOperationalStatus))
                    For Each interval As AERReportDefs.AERTable3Enum In stations(n).IntervalsReported
                        Dim flags As DPA(Of AERData.IntervalOperationalStatus) = FlagIntervals(pcs, interval, first)
                        If flags IsNot Nothing Then flagging.Add(interval, flags)
                    Next
                    data.IntervalOperationFlagging(ss.StationID) = flagging
                End If
                If ss.PIDIsDBIO(intv) Then LoadDataPoints(di, data, statusPID, ss, intv, first)
            End If

            For Each rd As AERConfigDefs.AERConfigItem In stations(n).ReportDetailDefinitions
                Dim pid As Integer = rd.PID(intv)
                Dim values As DPANumeric(Of TermiteDecimalMC) = AddValues(di, data, pid, rd.CedarIntervalDefinition(intv), first)
                AddValues(di, data, rd.MCPID(intv), rd.CedarIntervalDefinition(intv), first)
                If rd.PIDIsDBIO(intv) Then LoadDataPoints(di, data, pid, rd, intv, first)
                LoadDataPoints(di, data, rd.AEREditPID, rd, intv, first)
                LoadOccurrences(di, data, rd.DowntimePID, True, first)
                LoadOccurrences(di, data, rd.ExceedancePID, False, first)
                If rd.ReportsAvailability Then
                    AddValues(di, data, rd.PID(avail), rd.CedarIntervalDefinition(avail), first)
                    If rd.PIDIsDBIO(avail) Then LoadDataPoints(di, data, rd.PID(avail), rd, avail, first)
                    If values IsNot Nothing AndAlso flagging IsNot Nothing AndAlso flagging.ContainsKey(rd.Interval(intv)) AndAlso Not data.Availability.ContainsKey(pid) Then
                        data.Availability.Add(pid, PercentAvailable(values, flagging(rd.Interval(intv))))
                    End If
                End If
            Next
        Next

        If progress IsNot Nothing Then
            progress.UpdateProgress(stations.Count, stations.Count)
            progress.Done()
        End If
        Return data
    End Function

    ''' <summary>
    ''' The interval of a CeDAR interval text such as "1m", "6m", "1h", "30d" or "1M" (a month);
    ''' Nothing for any other text.
    ''' </summary>
    Private Function IntervalOf(ByVal cedarInterval As String) As TimeInterval
        If String.IsNullOrEmpty(cedarInterval) OrElse Not IsNumeric(cedarInterval.Substring(0, cedarInterval.Length - 1)) Then Return Nothing
        Dim length As Integer = CInt(cedarInterval.Substring(0, cedarInterval.Length - 1))
        Select Case cedarInterval.Substring(cedarInterval.Length - 1)
            Case "m" : Return New TimeInterval(length, DateInterval.Minute)
            Case "h" : Return New TimeInterval(length, DateInterval.Hour)
            Case "d" : Return New TimeInterval(length, DateInterval.Day)
            Case "M" : Return New TimeInterval(length, DateInterval.Month)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The number of intervals starting in the month that begins at first.
    ''' </summary>
    Private Function IntervalCount(ByVal first As Date, ByVal interval As TimeInterval) As Integer
        Dim count As Integer = 0
        Do While DateAdd(interval.IntervalType, CDbl(count) * interval.IntervalLength, first) < first.AddMonths(1)
            count += 1
        Loop
        Return count
    End Function

    Private Function LoadValues(ByVal di As DIWrapper, ByVal pid As Integer, ByVal cedarInterval As String, ByVal first As Date) As DPANumeric(Of TermiteDecimalMC)
        Dim interval As TimeInterval = IntervalOf(cedarInterval)
        If interval Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "AER-0078", String.Format("Interval '{0}' of PID {1} is not supported.", cedarInterval, PIDToStr(pid)))
            Return Nothing
        End If
        Return di.Param_GetDPA_TermiteDecimalMC(pid, first, IntervalCount(first, interval), interval, PIDToStr(pid))
    End Function

    Private Function AddValues(ByVal di As DIWrapper, ByVal data As AERData, ByVal pid As Integer, ByVal cedarInterval As String, ByVal first As Date) As DPANumeric(Of TermiteDecimalMC)
        If pid <> 0 AndAlso Not data.PIDData.ContainsKey(pid) Then
            Dim values As DPANumeric(Of TermiteDecimalMC) = LoadValues(di, pid, cedarInterval, first)
            If values IsNot Nothing Then data.PIDData.Add(pid, values)
        End If
        If data.PIDData.ContainsKey(pid) Then Return data.PIDData(pid)
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads the stored data points of a PID from the table its edits are saved to.
    ''' </summary>
    Private Sub LoadDataPoints(ByVal di As DIWrapper, ByVal data As AERData, ByVal pid As Integer, ByVal item As AERConfigDefs.AERConfigItem, ByVal source As AERConfigDefs.AERConfigItem.ReportingTypeEnum, ByVal first As Date)
        Dim intervalDef As String = item.CedarIntervalDefinition(source)
        Dim interval As TimeInterval = IntervalOf(intervalDef)
        If pid = 0 OrElse interval Is Nothing OrElse data.DataPointData.ContainsKey(pid) Then Return
        Dim table As DIWrapper.DataPointTableEnum = If(item.UseShortTermData, DIWrapper.DataPointTableEnum.ShortTerm, DIWrapper.DataPointTableEnum.LongTerm)
        Dim dpa As New DPA(Of DataPointBasic_AERData)(PIDToStr(pid), first, IntervalCount(first, interval), interval)
        Dim points As List(Of DataPointBasicWrapper) = di.GetDataPoints(pid, intervalDef, first, dpa.EndDate, table)
        If points Is Nothing Then Return
        For Each point As DataPointBasicWrapper In points
            Dim index As Integer = dpa.IndexForTimestamp(point.TStamp)
            If index >= 0 AndAlso index < dpa.Count Then dpa.SetValue(index, New DataPointBasic_AERData(point))
        Next
        data.DataPointData.Add(pid, dpa)
    End Sub

    Private Sub LoadOccurrences(ByVal di As DIWrapper, ByVal data As AERData, ByVal occPID As Integer, ByVal downtime As Boolean, ByVal first As Date)
        If occPID = 0 OrElse data.OccurrenceData.ContainsKey(occPID) Then Return
        Dim occurrences As List(Of OccurrenceRecordWrapper) = di.GetOccurrences(first, first.AddMonths(1).AddSeconds(-1), downtime, Not downtime, _
            OccurrenceExclusionRetrievalOptions.BothInclusionAndExclusion, False, New List(Of Integer) From {occPID})
        If occurrences Is Nothing Then Return
        Dim byStart As New Dictionary(Of Date, OccurrenceRecordWrapper)
        For Each occ As OccurrenceRecordWrapper In occurrences
            byStart(occ.TStamp) = occ
        Next
        data.OccurrenceData.Add(occPID, byStart)
    End Sub

    ''' <summary>
    ''' Flags each interval of the month by the station status points inside it: Off when the
    ''' station was shut down throughout, CompleteOn when it never was, PartialOn otherwise. The
    ''' code is the combination of the operating points' codes (of all of them when Off).
    ''' </summary>
    Private Function FlagIntervals(ByVal pcs As DPA(Of PCFunctions.PCEnum), ByVal interval As AERReportDefs.AERTable3Enum, ByVal first As Date) As DPA(Of AERData.IntervalOperationalStatus)
        Dim ti As TimeInterval = IntervalOf(AERReportDefs.Table3EnumToCeDARInterval(interval))
        If ti Is Nothing Then Return Nothing
        Dim flags As New DPA(Of AERData.IntervalOperationalStatus)(pcs.Description, first, IntervalCount(first, ti), ti)
        For i As Integer = 0 To flags.Count - 1
            Dim firstPoint As Integer = Math.Max(0, pcs.IndexForTimestamp(flags.TimestampForIndex(i)))
            Dim lastPoint As Integer = Math.Max(firstPoint, Math.Min(pcs.Count, pcs.IndexForTimestamp(flags.TimestampForIndex(i + 1))) - 1)
            Dim status As New AERData.IntervalOperationalStatus
            Dim onCount As Integer = 0
            For j As Integer = firstPoint To lastPoint
                Dim pc As PCFunctions.PCEnum = pcs.GetValue(j)
                If PCMCConversions.PCToAERTable1Enum(pc).GetValueOrDefault(AERReportDefs.AERTable1Enum.NOP) <> AERReportDefs.AERTable1Enum.SHD Then
                    onCount += 1
                    status.PC = If(onCount = 1, pc, PCFunctions.CombineProcessCodes(status.PC, pc))
                ElseIf onCount = 0 Then
                    status.PC = If(j = firstPoint, pc, PCFunctions.CombineProcessCodes(status.PC, pc))
                End If
            Next
            If onCount = 0 Then
                status.Duration = AERData.IntervalOperationDurationEnum.Off
            ElseIf onCount = lastPoint - firstPoint + 1 Then
                status.Duration = AERData.IntervalOperationDurationEnum.CompleteOn
            Else
                status.Duration = AERData.IntervalOperationDurationEnum.PartialOn
            End If
            flags.SetValue(i, status)
        Next
        Return flags
    End Function

    ''' <summary>
    ''' Percent of the operating intervals whose value is valid, measured data; null when the
    ''' station did not operate.
    ''' </summary>
    Private Function PercentAvailable(ByVal values As DPANumeric(Of TermiteDecimalMC), ByVal flags As DPA(Of AERData.IntervalOperationalStatus)) As TermiteDecimalMC
        Dim operating As Integer = 0
        Dim valid As Integer = 0
        For i As Integer = 0 To flags.Count - 1
            If flags.GetValue(i).Duration <> AERData.IntervalOperationDurationEnum.Off Then
                operating += 1
                Dim vmc As TermiteDecimalMC = values.GetVMC_DecimalMC(flags.TimestampForIndex(i))
                If vmc.HasValue AndAlso MCFunctions.IsMCGoodAndNotSubstituted(vmc.MC) Then valid += 1
            End If
        Next
        If operating = 0 Then Return CType(TermiteDecimalMC.Null, TermiteDecimalMC)
        Return New TermiteDecimalMC(100D * valid / operating, MCFunctions.MCEnum.MC_Normal)
    End Function

End Module
