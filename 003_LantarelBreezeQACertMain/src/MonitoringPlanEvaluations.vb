Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.QACertMain
    ''' <summary>
    ''' Module members are implicitly shared, so every handler on
    ''' GetQualificationEvaluationProgressChanged receives progress from every evaluation run in the
    ''' process, with no way to tell the runs apart.
    ''' </summary>
    Public Module MonitoringPlanEvaluations

        Public Event GetQualificationEvaluationProgressChanged(ByVal sender As Object, ByVal e As QualificationEvaluationProgressChangedEvent)

        ''' <summary>
        ''' PercentDone runs from 0 to 100. The history parse reports within 0 to 90, and completion
        ''' is reported once as 100 with a Nothing sender.
        ''' </summary>
        Public Class QualificationEvaluationProgressChangedEvent
            Inherits EventArgs

            Public PercentDone As Integer
            Public Description As String

            Public Sub New(ByVal percentage As Integer, ByVal desc As String)
                PercentDone = percentage
                Description = desc
            End Sub

            Public Overrides Function ToString() As String
                Return Description
            End Function
        End Class

        ''' <summary>
        ''' Returns a new MonitoringPlan populated with the Qualification data for a given year.  Qualification data that is only partially filled in will
        ''' assume available data is correct.  If qualification data is left completely blank, this function will try to use source data to populate the monitoring plan
        ''' to use this function to populate a completely new year of data.  If there is not enough source data, this function will not be able to populate the data.
        ''' </summary>
        ''' <param name="mp"></param>
        ''' <param name="qualYear"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetQualificationEvaluations(ByVal mp As MonitoringPlan, ByVal qualYear As Integer, ByVal historyFolder As String) _
                        As Lantarel.Breeze.XmlMonPlan.MonitoringPlan

            ' as part of this analysis, we will evaluate all uspids in the current version of the monitoring plan, 
            ' so we can return a listing of the qualifications for every location in the monitoring plan
            ' this does mean, however, that if there are new locations, we will not reflect the new locations by simply
            ' running this module, instead, the calling routine must add the new locations to the monitoring plan prior to calling this
            ' function
            ' if there is no change in the monitor qualification percentages, we do not create a new instance of monitor qualification.
            ' Otherwise, if there is a difference, create a new instance of monitor qualification.
            Dim hdl As New HistoryDataLoader(historyFolder)
            Dim parseOK As Boolean = False
            ' The handler forwards parse progress through HistoryFolderParseProgress. It is
            ' removed after a successful parse, before the evaluation steps begin.
            AddHandler hdl.Folder.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress
            Try
                parseOK = hdl.Folder.ParseFiles()
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0381", String.Format("Unable to update qualification records: {0}.", ex.Message))
                Return Nothing
            End Try
            If Not parseOK Then
                MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0405", "Unable to parse history folder.")
                Return Nothing
            End If
            RemoveHandler hdl.Folder.ParseFolderProgressChanged, AddressOf HistoryFolderParseProgress

            ' The returned plan holds only the header fields, the configurations active in
            ' qualYear - 1, their locations, and new or changed qualification records. This is the
            ' subset shape MergeMonitoringQualifications requires of its update plan.
            Dim mpNew As New Lantarel.Breeze.XmlMonPlan.MonitoringPlan
            mpNew.ORISCode = mp.ORISCode
            mpNew.Version = mp.Version
            mpNew.MonitoringPlanCommentData = mp.MonitoringPlanCommentData
            mpNew.noNamespaceSchemaLocation = mp.noNamespaceSchemaLocation

            ' Find the set of all uspids that had stack configurations during the qualification year in question
            Dim uspids As New List(Of String)
            If Not mp.UnitStackConfigurationData Is Nothing Then
                For Each usc As UnitStackConfigurationData In mp.UnitStackConfigurationData
                    ' we only want those stack configurations that were active at some point during the qualification year
                    If usc.IsConfigurationActive_(New Date(qualYear - 1, 1, 1), New Date(qualYear - 1, 12, 31, 23, 59, 0)) Then
                        Dim uscNew As New UnitStackConfigurationData
                        uscNew.EndDate = usc.EndDate
                        uscNew.BeginDate = usc.BeginDate
                        uscNew.StackPipeID = usc.StackPipeID
                        uscNew.UnitID = usc.UnitID
                        mpNew.UnitStackConfigurationData.Add(uscNew)
                        If Not uspids.Contains(uscNew.StackPipeID) Then uspids.Add(uscNew.StackPipeID)
                    End If
                Next
            End If

            ' For every uspid in the stack configurations we will add at least a location to the new monitoring plan so that we can
            ' track all locations in the monitoring plan.  If a uspid already has one or more existing qualifications, we will
            ' check to see if they need to be updated and if so, update the record.

            For Each msp As IUnitStackPipe In mp.UnitsStacksPipes_()
                ' if we need to, add this location to the new monitoring plan
                If uspids.Contains(msp.ID_()) Then
                    Dim found As IUnitStackPipe = Nothing
                    found = mpNew.FindUnitStackPipe_(msp.ID_())
                    If found Is Nothing Then
                        ' we create this location so that we can add data to it
                        found = mpNew.AddMonitorLocation_(msp.ID_())
                        ' copy any location specific fields that have no data driven analysis to the mp we will be returning
                        CopyLocationSpecificFields(msp, found)
                    End If
                End If

                ' if the uspid has no qualifications, there is nothing for us to do
                If msp.MonitoringQualificationData().Count = 0 Then Continue For

                Dim foundMsp As IUnitStackPipe = Nothing

                For Each mqd As MonitoringQualificationData In msp.MonitoringQualificationData()
                    ' qualification records that ended before the year prior to the qualification year are not evaluated
                    If mqd.EndDate_.Year < qualYear - 1 Then Continue For

                    ' Only gas-firing, peaking and seasonal peaking records are evaluated.
                    ' FindYearlyQualificationPercentage and CalculateEndDateOfMonitorQualification
                    ' handle only these three.
                    Select Case mqd.QualificationTypeCode
                        Case QualTypeCodeType.GasFiring, QualTypeCodeType.Peaking, QualTypeCodeType.SeasonalPeaking
                        Case Else
                            Continue For
                    End Select

                    ' make sure the location exists in the new monitoring plan
                    foundMsp = mpNew.FindUnitStackPipe_(msp.ID_())
                    If foundMsp Is Nothing Then
                        foundMsp = mpNew.AddMonitorLocation_(msp.ID_())
                        CopyLocationSpecificFields(msp, foundMsp)
                    End If

                    ' look for most recent qualification data for the year prior and see if it has a projection
                    Dim mpYear1 As MonitoringQualPercentData = Nothing
                    Dim mpYear2 As MonitoringQualPercentData = Nothing
                    Dim percentRest As New List(Of MonitoringQualPercentData)

                    ' Percent rows are sorted by QualificationYear: Q-1 goes to mpYear1, Q goes to
                    ' mpYear2, and later years go to percentRest. Earlier years are dropped. A row
                    ' with no year reads as 0 and so is dropped too. If two rows share a year, the
                    ' last one wins.
                    For Each o As Object In mqd.Items
                        Dim mqp As MonitoringQualPercentData = TryCast(o, MonitoringQualPercentData)
                        If mqp Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0382", "Error in typecasting a child of Monitoring Qualification Data to Monitoring Qualification Percentage.")
                            ' Any failure returns Nothing for the whole plan, so results already
                            ' built for other locations are discarded as well.
                            Return Nothing
                        End If
                        If mqp.QualificationYear_.GetValueOrDefault = qualYear - 1 Then
                            mpYear1 = mqp
                        ElseIf mqp.QualificationYear_.GetValueOrDefault = qualYear Then
                            mpYear2 = mqp
                        ElseIf mqp.QualificationYear_.GetValueOrDefault > qualYear Then
                            ' we do want to keep these because if they are wrong they have to be changed, but we don't want them to affect how we evaluate 
                            ' the monitor qualifications
                            percentRest.Add(mqp)
                        End If
                    Next

                    ' if there is no qualification data at all for the previous year (and no projections as well for the prior year) we cannot
                    ' do any sort of an evaluation using this tool.  You should make sure your qualification data is complete so that
                    ' this year's qualification data can easily be evaluated
                    If qualYear - 1 >= mqd.BeginDate.Year AndAlso mpYear1 Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0383", String.Format("Unable to find qualification data for year {0} to update Monitor Qualification Percentage.", qualYear - 1))
                        Return Nothing
                    End If

                    ' see what is the most recent data available for us in the provided format to evaluate what new information the user must fill in
                    If Not mpYear1 Is Nothing Then

                        ' we are going to see if our data specificiations are being filled in consistently with the rest of the qualification data
                        Dim dataTypeCheck As Boolean = True

                        ' For qualYear Q, a Q-1 row whose Yr3 is actual is expected to cover Q-4,
                        ' Q-3 and Q-2. In any case Yr1 must be no earlier than Q-4. The three
                        ' years must be consecutive. A mismatch only warns, and the evaluation
                        ' goes on.
                        If (mpYear1.Yr3QualificationDataTypeCode = QualDataTypeCodeType.Actual AndAlso mpYear1.Yr1QualificationDataYear_.GetValueOrDefault <> qualYear - 4) OrElse _
                            mpYear1.Yr1QualificationDataYear_.GetValueOrDefault < qualYear - 4 Then
                            dataTypeCheck = False
                        End If
                        If mpYear1.Yr2QualificationDataYear_.GetValueOrDefault <> mpYear1.Yr1QualificationDataYear_.GetValueOrDefault + 1 Then dataTypeCheck = False
                        If mpYear1.Yr3QualificationDataYear_.GetValueOrDefault <> mpYear1.Yr2QualificationDataYear_.GetValueOrDefault + 1 Then dataTypeCheck = False

                        If Not dataTypeCheck Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0384", String.Format("Yearly data specifications are inconsistent with the qualification year of {0}.", qualYear - 1))
                        End If
                    ElseIf Not mpYear2 Is Nothing Then
                        ' we are going to see if our data specificiations are being filled in consistently with the rest of the qualification data
                        Dim dataTypeCheck As Boolean = True

                        ' A Q row used without a Q-1 row is expected to start with a non-actual
                        ' Yr1, followed by two projected years in consecutive order. A mismatch
                        ' only warns.
                        If mpYear2.Yr1QualificationDataTypeCode = QualDataTypeCodeType.Actual OrElse mpYear2.QualificationYear_.GetValueOrDefault <> qualYear Then
                            dataTypeCheck = False
                        End If
                        If mpYear2.Yr2QualificationDataTypeCode <> QualDataTypeCodeType.Projected OrElse mpYear2.Yr2QualificationDataYear_.GetValueOrDefault <> mpYear2.Yr1QualificationDataYear_.GetValueOrDefault + 1 Then dataTypeCheck = False
                        If mpYear2.Yr3QualificationDataTypeCode <> QualDataTypeCodeType.Projected OrElse mpYear2.Yr3QualificationDataYear_.GetValueOrDefault <> mpYear2.Yr2QualificationDataYear_.GetValueOrDefault + 1 Then dataTypeCheck = False

                        If Not dataTypeCheck Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BQAM-0385", String.Format("Yearly data projections are inconsistent with the qualification year of {0}.", qualYear - 1))
                        End If
                    End If

                    Dim mpNewYear2 As New MonitoringQualPercentData
                    ' The percentage always comes from the history of year qualYear - 1. It is
                    ' rounded to one decimal place, and every slot written below takes this same
                    ' value.
                    Dim pct As Decimal? = FindYearlyQualificationPercentage(mqd.QualificationTypeCode, hdl, qualYear - 1, mp, msp.ID_())
                    If Not pct.HasValue Then
                        MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0386", String.Format("Unable to determine yearly heat rate usage for year {0}.", qualYear - 1))
                        Return Nothing
                    End If

                    With mpNewYear2
                        ' By definition, in this analyzer, mpNewYear2 is always being prepared for qualYear - a new set of data - the only
                        ' difference is the Year1 data may be stale if it is being updated to an actual to replace a projection

                        ' so, if there is no data for qyear-1, the data for qyear is used
                        If Not mpYear1 Is Nothing Then

                            ' is qyear-1 row data too old?
                            If mpYear1.Yr3QualificationDataTypeCode = QualDataTypeCodeType.Actual Then
                                .Yr1QualificationDataYear = mpYear1.Yr2QualificationDataYear
                                .Yr1PercentageValue = mpYear1.Yr2PercentageValue
                                .Yr1QualificationDataTypeCode = mpYear1.Yr2QualificationDataTypeCode
                                .Yr2QualificationDataYear = mpYear1.Yr3QualificationDataYear
                                .Yr2PercentageValue = mpYear1.Yr3PercentageValue
                                .Yr2QualificationDataTypeCode = mpYear1.Yr3QualificationDataTypeCode
                                .Yr3QualificationDataYear_ = qualYear - 1
                                .Yr3QualificationDataTypeCode = QualDataTypeCodeType.Actual
                                .Yr3PercentageValue_ = pct.GetValueOrDefault
                            Else
                                ' it is not too old, we are just updating a projection
                                .Yr1QualificationDataYear = mpYear1.Yr1QualificationDataYear
                                .Yr1PercentageValue = mpYear1.Yr1PercentageValue
                                .Yr1QualificationDataTypeCode = mpYear1.Yr1QualificationDataTypeCode
                                .Yr2QualificationDataYear = mpYear1.Yr2QualificationDataYear
                                .Yr2PercentageValue = mpYear1.Yr2PercentageValue
                                .Yr2QualificationDataTypeCode = mpYear1.Yr2QualificationDataTypeCode
                                .Yr3QualificationDataYear = mpYear1.Yr3QualificationDataYear
                                .Yr3PercentageValue = mpYear1.Yr3PercentageValue
                                .Yr3QualificationDataTypeCode = mpYear1.Yr3QualificationDataTypeCode

                                ' replace the projection for the qualification year with the actual value
                                If mpYear1.Yr1QualificationDataYear_.GetValueOrDefault = qualYear Then
                                    .Yr1QualificationDataTypeCode = QualDataTypeCodeType.Actual
                                    .Yr1PercentageValue_ = pct.GetValueOrDefault
                                ElseIf mpYear1.Yr2QualificationDataYear_.GetValueOrDefault = qualYear Then
                                    .Yr2QualificationDataTypeCode = QualDataTypeCodeType.Actual
                                    .Yr2PercentageValue_ = pct.GetValueOrDefault
                                ElseIf mpYear1.Yr3QualificationDataYear_.GetValueOrDefault = qualYear Then
                                    .Yr3QualificationDataTypeCode = QualDataTypeCodeType.Actual
                                    .Yr3PercentageValue_ = pct.GetValueOrDefault
                                End If
                            End If
                        ElseIf Not mpYear2 Is Nothing Then
                            ' With no Q-1 row, Yr1 becomes qualYear with pct as an actual value.
                            ' Yr2 and Yr3 keep the Q row's values.
                            .Yr1QualificationDataYear_ = qualYear
                            .Yr1PercentageValue_ = pct.GetValueOrDefault
                            .Yr1QualificationDataTypeCode = QualDataTypeCodeType.Actual
                            .Yr2QualificationDataYear = mpYear2.Yr2QualificationDataYear
                            .Yr2PercentageValue = mpYear2.Yr2PercentageValue
                            .Yr2QualificationDataTypeCode = mpYear2.Yr2QualificationDataTypeCode
                            .Yr3QualificationDataYear = mpYear2.Yr3QualificationDataYear
                            .Yr3PercentageValue = mpYear2.Yr3PercentageValue
                            .Yr3QualificationDataTypeCode = mpYear2.Yr3QualificationDataTypeCode
                        Else
                            MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0387", String.Format("Unable to find qualification year or previous year data to update qualifications - year {0}.", qualYear))
                            Return Nothing
                        End If
                        .QualificationYear_ = qualYear
                        ' The divisor is always 3, and a missing slot counts as 0. Example: 80.0,
                        ' 90.0 and 100.0 average to 90. With only two slots filled, 90 and 90
                        ' average to 60.
                        .AveragePercentValue_ = (.Yr1PercentageValue_.GetValueOrDefault + .Yr2PercentageValue_.GetValueOrDefault + .Yr3PercentageValue_.GetValueOrDefault) / 3
                    End With

                    ' Now that we have calculated the one potentially new set of data for this monitor qualification,
                    ' we must determine if we even need to add new data.  If the one yearly percent does differ from the data
                    ' for qyear, check to see if all the rest of the data differs.

                    Dim changeRequired As Boolean = True
                    If Not mpYear2 Is Nothing Then
                        changeRequired = MonitorQualificationPercentsDiffer(mpNewYear2, mpYear2)
                    End If

                    Dim mqdNew As MonitoringQualificationData = Nothing
                    ' The new record copies the type and dates of the original and goes into mpNew
                    ' only. No field of mp is assigned anywhere in this function.
                    If changeRequired Then
                        mqdNew = New MonitoringQualificationData
                        mqdNew.BeginDate = mqd.BeginDate
                        mqdNew.EndDate = mqd.EndDate
                        mqdNew.QualificationTypeCode = mqd.QualificationTypeCode
                        mqdNew.Items.Add(mpNewYear2)
                        foundMsp.MonitoringQualificationData().Add(mqdNew)
                    End If

                    ' we have to evaluate if the other years also need to change, and if so add them to the new instance of the qualification record.
                    ' once this object is created, it automatically becomes the object that is saved (because this is a reference type).
                    If Not mqdNew Is Nothing Then
                        ' Each later row is rebuilt from a copy. Only slots whose year is qualYear
                        ' - 1 are replaced, and only if their percent differs from pct or their
                        ' type is not actual. Example: a Q+1 row covering Q-1, Q and Q+1 with a
                        ' projected Q-1 gets Q-1 = pct as actual.
                        For Each mpCheck As MonitoringQualPercentData In percentRest
                            mpNewYear2 = New MonitoringQualPercentData

                            ' fill in mpNewYear2 with default values then add the specific year changes that are required for mpCheck
                            mpNewYear2.AveragePercentValue = mpCheck.AveragePercentValue
                            mpNewYear2.QualificationYear = mpCheck.QualificationYear
                            mpNewYear2.Yr1PercentageValue = mpCheck.Yr1PercentageValue
                            mpNewYear2.Yr1QualificationDataTypeCode = mpCheck.Yr1QualificationDataTypeCode
                            mpNewYear2.Yr1QualificationDataYear = mpCheck.Yr1QualificationDataYear
                            mpNewYear2.Yr2PercentageValue = mpCheck.Yr2PercentageValue
                            mpNewYear2.Yr2QualificationDataTypeCode = mpCheck.Yr2QualificationDataTypeCode
                            mpNewYear2.Yr2QualificationDataYear = mpCheck.Yr2QualificationDataYear
                            mpNewYear2.Yr3PercentageValue = mpCheck.Yr3PercentageValue
                            mpNewYear2.Yr3QualificationDataTypeCode = mpCheck.Yr3QualificationDataTypeCode
                            mpNewYear2.Yr3QualificationDataYear = mpCheck.Yr3QualificationDataYear

                            ' now set the update changes that are necessary
                            Dim updated As Boolean = False
                            If mpCheck.Yr1QualificationDataYear_.GetValueOrDefault = qualYear - 1 Then
                                ' if anything isn't the latest value, replace the value
                                If mpCheck.Yr1PercentageValue_.GetValueOrDefault <> pct.GetValueOrDefault OrElse mpCheck.Yr1QualificationDataTypeCode <> QualDataTypeCodeType.Actual Then
                                    mpNewYear2.Yr1PercentageValue_ = pct
                                    mpNewYear2.Yr1QualificationDataTypeCode = QualDataTypeCodeType.Actual
                                    updated = True
                                End If
                            End If
                            If mpCheck.Yr2QualificationDataYear_.GetValueOrDefault = qualYear - 1 Then
                                ' if anything isn't the latest value, replace the value
                                If mpCheck.Yr2PercentageValue_.GetValueOrDefault <> pct.GetValueOrDefault OrElse mpCheck.Yr2QualificationDataTypeCode <> QualDataTypeCodeType.Actual Then
                                    mpNewYear2.Yr2PercentageValue_ = pct
                                    mpNewYear2.Yr2QualificationDataTypeCode = QualDataTypeCodeType.Actual
                                    updated = True
                                End If
                            End If
                            If mpCheck.Yr3QualificationDataYear_.GetValueOrDefault = qualYear - 1 Then
                                ' if anything isn't the latest value, replace the value
                                If mpCheck.Yr3PercentageValue_.GetValueOrDefault <> pct.GetValueOrDefault OrElse mpCheck.Yr3QualificationDataTypeCode <> QualDataTypeCodeType.Actual Then
                                    mpNewYear2.Yr3PercentageValue_ = pct
                                    mpNewYear2.Yr3QualificationDataTypeCode = QualDataTypeCodeType.Actual
                                    updated = True
                                End If
                            End If

                            If updated Then
                                ' do we really need a new mpNewYear2 based on a difference of data or have we already updated everything
                                ' in the past record additions (perhaps a user is re-updating the qualifications for another year of data available)
                                If MonitorQualificationPercentsDiffer(mpCheck, mpNewYear2) Then
                                    mpNewYear2.AveragePercentValue_ = (mpNewYear2.Yr1PercentageValue_.GetValueOrDefault + mpNewYear2.Yr2PercentageValue_.GetValueOrDefault + mpNewYear2.Yr3PercentageValue_.GetValueOrDefault) / 3
                                    mqdNew.Items.Add(mpNewYear2)
                                End If
                            End If
                        Next
                    End If

                    ' find the end date of the new qualification record, make sure this record being created will end eventually, if necessary
                    If Not mqdNew Is Nothing Then
                        ' The end date is worked out only after all rows are in mqdNew, because
                        ' the end date functions scan every row.
                        Dim endDate As Date? = CalculateEndDateOfMonitorQualification(mqdNew)
                        ' A record with no end date stays open-ended unless a date is calculated.
                        ' A record that has one is reset to the calculated date. If none can be
                        ' calculated, the comparison runs against the default Date and the end
                        ' date is cleared to an empty string.
                        If Not String.IsNullOrEmpty(mqdNew.EndDate) OrElse endDate.HasValue Then
                            ' fix the end date if the end date does not match the end date as calculated
                            If mqdNew.EndDate_ <> endDate.GetValueOrDefault Then
                                If Not endDate.HasValue Then
                                    mqdNew.EndDate = ""
                                Else
                                    mqdNew.EndDate_ = endDate.GetValueOrDefault
                                End If
                            End If
                        End If
                    End If
                Next
            Next

            RaiseEvent GetQualificationEvaluationProgressChanged(Nothing, New QualificationEvaluationProgressChangedEvent(100, "Evaluation Calculations Complete"))

            Return mpNew
        End Function


        Private Sub HistoryFolderParseProgress(o As Object, e As Lantarel.Breeze.OfficialData.HistoryFileParsedEvent)
            ' send the percent indicator for the file adding only 90% as the maximum percent for the first part of the process,
            ' and leaving 10% in reserve for the second part of qualification evaluation
            Dim percent As Integer = CInt(e.PercentDone * 0.9)
            RaiseEvent GetQualificationEvaluationProgressChanged(o, New QualificationEvaluationProgressChangedEvent(percent, "Parsing " & e.FileParsed))
        End Sub

        Private Function FindYearlyQualificationPercentage(qualType As QualTypeCodeType, histLoader As HistoryDataLoader, year As Integer, mpMonPlan As MonitoringPlan, uspID As String) _
            As Decimal?

            If histLoader Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0388", "Unable to evaluate qualification data without history loader.")
                Return Nothing
            End If

            ' The folder is parsed again here only if no emission files are loaded yet. After
            ' GetQualificationEvaluations has parsed it, this is skipped.
            If histLoader.Folder.EmissionFiles.Count = 0 Then
                If Not histLoader.Folder.ParseFiles Then
                    MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0389", "Unable to parse history folder to evaluate qualifiction data.")
                    Return Nothing
                End If
            End If

            If mpMonPlan Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0390", "Unable to evaluate qualification data without a monitoring plan.")
                Return Nothing
            End If

            Dim uspidMsp As IUnitStackPipe = mpMonPlan.FindUnitStackPipe_(uspID)
            If uspidMsp Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0391", String.Format("Unable to find USP '{0}' in monitoring plan for evaluation of qualification data.", uspID))
                Return Nothing
            End If

            Dim dteStart As New Date(year, 1, 1)
            Dim dteEnd As New Date(year, 12, 31, 23, 59, 0)
            Dim fuels As New List(Of String)

            Dim totalFuelUse As Decimal = 0
            Dim totalCapacity As Decimal = 0

            ' Every qualification type except gas firing, peaking and seasonal peaking returns
            ' Nothing with a message. GetQualificationEvaluations then treats that as fatal.
            Select Case qualType
                Case QualTypeCodeType.Complex, QualTypeCodeType.ParameterWindBack, QualTypeCodeType.Equivalency
                    MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0392", String.Format("Qualification type '{0}' is by petition and is not evaluated.", FirstEnumName(qualType)))
                    Return Nothing
                Case QualTypeCodeType.HgSorbentFiring
                    MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0393", String.Format("Software is not prepared to prepare qualifications for type '{0}'.", FirstEnumName(qualType)))
                    Return Nothing
                Case QualTypeCodeType.LMEA, QualTypeCodeType.LMES
                    MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0394", String.Format("Software is not prepared to handle LME data for qualification evaluation of type '{0}'.", FirstEnumName(qualType)))
                    Return Nothing
                Case QualTypeCodeType.Peaking, QualTypeCodeType.SeasonalPeaking
                    ' these two qualification types share the ability to determine total unit capacity for the year
                    Dim uspUnit As UnitData = TryCast(uspidMsp, UnitData)
                    If uspUnit Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0395", String.Format("Unable to typecast '{0}' into Unit Data class to determine unit capacity.", uspID))
                        Return Nothing
                    End If
                    ' Peaking sums capacity over the calendar year, and seasonal peaking over the
                    ' ozone season from CalendarRoutines. The hourly operating data below is
                    ' always loaded for the whole calendar year.
                    Dim dteStartCalc As Date = dteStart
                    Dim dteEndCalc As Date = dteEnd
                    If qualType = QualTypeCodeType.SeasonalPeaking Then
                        dteStartCalc = CalendarRoutines.OzoneSeasonStartDate(year)
                        dteEndCalc = CalendarRoutines.OzoneSeasonEndDate(year)
                    End If
                    Dim capSearchDate As Date = dteStartCalc
                    Dim cap As UnitCapacityData = Nothing
                    ' Capacity is summed hour by hour, and an hour with no capacity record adds 0.
                    ' Example: a constant capacity of 100 over a 365-day year sums to 876,000,
                    ' because the loop covers 8760 hours.
                    Do While capSearchDate <= dteEndCalc
                        If cap Is Nothing OrElse cap.EndDateHour_ < capSearchDate Then
                            cap = uspUnit.GetUnitCapacity_(capSearchDate)
                        End If
                        If Not cap Is Nothing Then
                            totalCapacity += cap.MaximumHourlyHeatInputCapacity_.GetValueOrDefault
                        End If
                        capSearchDate = capSearchDate.AddHours(1)
                    Loop

                    ' This also keeps the peaking division further down from dividing by zero.
                    If totalCapacity = 0 Then
                        MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0396", String.Format("Yearly heat rate capacity calculated to zero for unit '{0}', unable to evaluate qualifications.", uspID))
                        Return Nothing
                    End If
                Case QualTypeCodeType.GasFiring
                    ' find the total count of all gas flow system fuels
                    For Each mss As MonitoringSystemData In uspidMsp.MonitoringSystemData()
                        If mss.IsGasFlowSystem_ AndAlso mss.IsSystemActive(New Date(year, 1, 1), New Date(year, 12, 31, 23, 59, 0)) Then
                            ' Each fuel code is counted once, even if several active gas flow
                            ' systems share it. With no such system, the gas sum stays 0 and the
                            ' result is 0 percent.
                            If Not fuels.Contains(mss.FuelCode_) Then fuels.Add(mss.FuelCode_)
                        End If
                    Next
            End Select

            ' if we don't find the appropriate data to do this evaluation, we should raise an error AND set the final bold percent to nothing
            Dim boldPct As Decimal? = Nothing

            ' collect the hour by hour data for the year
            Dim dOP As DPANumeric(Of TermiteDecimal) = Nothing
            Dim dOPCF As DPANumeric(Of TermiteDecimal) = Nothing

            ' if the load data doesn't retrieve, then we will cancel this comparison
            Try
                dOP = TryCast(histLoader.LoadHourlyData(mpMonPlan.ORISCode_, uspID, dteStart, dteEnd, _
                                                       "BQAM-0397", False, HistoryLoadableHourlyParameter.Unit_Time, Nothing), DPANumeric(Of TermiteDecimal))
                dOPCF = TryCast(histLoader.LoadHourlyData(mpMonPlan.ORISCode_, uspID, dteStart, dteEnd, _
                                                       "BQAM-0398", False, HistoryLoadableHourlyParameter.Unit_HIRate, Nothing), DPANumeric(Of TermiteDecimal))
            Catch ex As Exception
                ' do nothing, if the data doesn't exist we will not check it
                dOP = Nothing
                dOPCF = Nothing
            End Try

            ' Both hourly series must load, or no percentage is produced.
            If dOP Is Nothing OrElse dOPCF Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0399", String.Format("Unable to evaluate qualification for USP '{0}', errors in retrieving unit history data.", uspID))
                Return Nothing
            End If

            For hrCalc As Integer = 0 To dOP.Count - 1
                ' For each hour, OperatingTime is multiplied by OperatingTimeCF. A missing value
                ' in either series reads as 0, so that hour adds nothing.
                totalFuelUse += (dOP.GetValue_Decimal(hrCalc).GetValueOrDefault * dOPCF.GetValue_Decimal(hrCalc).GetValueOrDefault)
            Next

            Select Case qualType
                Case QualTypeCodeType.GasFiring
                    ' if there was no use at all, the unit is considered to be fully gas fired
                    If totalFuelUse = 0 Then
                        boldPct = 100
                    Else
                        Dim dbtu As DPANumeric(Of TermiteDecimalMC) = Nothing
                        Dim dpct As DPANumeric(Of TermiteDecimalMC) = Nothing
                        Dim totalFuelDown As Decimal = 0

                        For Each strFuel As String In fuels
                            Try
                                dbtu = TryCast(histLoader.LoadHourlyData(mpMonPlan.ORISCode_, uspID, dteStart, dteEnd, _
                                                                       String.Format("BQAM-0371-{0}", strFuel), True, HistoryLoadableHourlyParameter.Gas_HIRate, strFuel), DPANumeric(Of TermiteDecimalMC))
                                dpct = TryCast(histLoader.LoadHourlyData(mpMonPlan.ORISCode_, uspID, dteStart, dteEnd, _
                                                                       String.Format("BQAM-0372-{0}", strFuel), True, HistoryLoadableHourlyParameter.Gas_Time, strFuel), DPANumeric(Of TermiteDecimalMC))
                            Catch ex As Exception
                                dbtu = Nothing
                                dpct = Nothing
                            End Try

                            ' One fuel that fails to load aborts the whole percentage. No partial
                            ' sum over the other fuels is returned.
                            If dbtu Is Nothing OrElse dpct Is Nothing Then
                                MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0373", String.Format("Unable to evaluate qualification for USP '{0}', errors in retrieving history data for fuel '{1}'.", uspID, strFuel))
                                Return Nothing
                            End If

                            ' the down status is not covered with this analysis, if that is important, it needs to be checked specifically by the user of this module

                            For hrCalc As Integer = 0 To dbtu.Count - 1
                                ' Btu is multiplied by PercentFuel hour by hour for each gas fuel,
                                ' summed over all fuels. A missing value reads as 0.
                                totalFuelDown += (dbtu.GetValue_Decimal(hrCalc).GetValueOrDefault * dpct.GetValue_Decimal(hrCalc).GetValueOrDefault)
                            Next
                        Next

                        ' calculate the percent of the use from the gas fuels
                        boldPct = 100 * totalFuelDown / totalFuelUse
                    End If
                Case QualTypeCodeType.Peaking, QualTypeCodeType.SeasonalPeaking
                    ' calculate the percent capacity of the unit
                    boldPct = 100 * totalFuelUse / totalCapacity
            End Select

            ' round the percent to one decimal place
            If boldPct.HasValue Then boldPct = Math.Round(boldPct.GetValueOrDefault, 1)

            Return boldPct
        End Function

        ''' <summary>
        ''' The blank location must already exist, because its fields are written in place. If
        ''' populated is of the other kind, the blank gets the defaults instead: a False indicator,
        ''' or the default Date with an empty retire date.
        ''' </summary>
        Private Sub CopyLocationSpecificFields(ByVal populated As IUnitStackPipe, ByRef blank As IUnitStackPipe)
            If populated Is Nothing OrElse blank Is Nothing Then Exit Sub

            If blank.IsUnit_ Then
                Dim pop As UnitData = TryCast(populated, UnitData)
                Dim nonLb As IndicatorType = IndicatorType.False
                If Not pop Is Nothing Then
                    nonLb = pop.NonLoadBasedIndicator
                End If
                Dim blk As UnitData = TryCast(blank, UnitData)
                If Not blk Is Nothing Then
                    blk.NonLoadBasedIndicator = nonLb
                End If
            Else
                Dim pop As StackPipeData = TryCast(populated, StackPipeData)
                Dim activeDate As Date
                Dim retireDate As String = ""
                If Not pop Is Nothing Then
                    activeDate = pop.ActiveDate
                    retireDate = pop.RetireDate
                End If
                Dim blk As StackPipeData = TryCast(blank, StackPipeData)
                If Not blk Is Nothing Then
                    blk.ActiveDate = activeDate
                    blk.RetireDate = retireDate
                End If
            End If
        End Sub

        ''' <summary>
        ''' The function returns False when both rows are Nothing and True when only one is.
        ''' Otherwise any difference in the average, the year, or a slot's value, type or year
        ''' counts. The plain properties are compared, not the underscored ones.
        ''' </summary>
        Public Function MonitorQualificationPercentsDiffer(ByVal value1 As MonitoringQualPercentData, ByVal value2 As MonitoringQualPercentData) As Boolean
            If value1 Is Nothing And value2 Is Nothing Then Return False
            If (value1 Is Nothing) Xor (value2 Is Nothing) Then Return True
            If value1.AveragePercentValue <> value2.AveragePercentValue OrElse value1.QualificationYear <> value2.QualificationYear Then Return True
            If value1.Yr1PercentageValue <> value2.Yr1PercentageValue OrElse value1.Yr1QualificationDataTypeCode <> value2.Yr1QualificationDataTypeCode OrElse value1.Yr1QualificationDataYear <> value2.Yr1QualificationDataYear Then Return True
            If value1.Yr2PercentageValue <> value2.Yr2PercentageValue OrElse value1.Yr2QualificationDataTypeCode <> value2.Yr2QualificationDataTypeCode OrElse value1.Yr2QualificationDataYear <> value2.Yr2QualificationDataYear Then Return True
            If value1.Yr3PercentageValue <> value2.Yr3PercentageValue OrElse value1.Yr3QualificationDataTypeCode <> value2.Yr3QualificationDataTypeCode OrElse value1.Yr3QualificationDataYear <> value2.Yr3QualificationDataYear Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Returns the correct end date for MonitoringQualificationData - most codes will be an external trigger - but gas firing and peaking can
        ''' be evaluated using this function
        ''' </summary>
        ''' <param name="qualData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CalculateEndDateOfMonitorQualification(ByVal qualData As MonitoringQualificationData) As Date?
            ' A record with no rows gets no end date. Unsupported types raise a message and also
            ' get none.
            If qualData Is Nothing Then Return Nothing
            If qualData.Items.Count = 0 Then Return Nothing
            Select Case qualData.QualificationTypeCode
                Case QualTypeCodeType.Peaking
                    Return PeakingEndDate(qualData)
                Case QualTypeCodeType.GasFiring
                    Return GasFiringEndDate(qualData)
                Case QualTypeCodeType.SeasonalPeaking
                    Return PeakingEndDate(qualData)
                Case Else
                    MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0374", String.Format("Software is not prepared to calculate End Date of MonitorQualificationData for qualification type '{0}'.", FirstEnumName(qualData.QualificationTypeCode)))
                    Return Nothing
            End Select
        End Function
        ''' <summary>
        ''' The end year is the earliest slot year with a percent above 20. A row whose average is
        ''' above 10 offers its Yr3 year when that is earlier than the year found so far. Example:
        ''' slots of 5, 25 and 8 for Q-3, Q-2 and Q-1 average 12.7, and the year stays Q-2.
        ''' </summary>
        Private Function PeakingEndDate(ByVal qualData As MonitoringQualificationData) As Date?
            If qualData Is Nothing Then Return Nothing
            Dim min As Integer? = Nothing
            Dim maxQualYear As Integer = 0
            For Each o As Object In qualData.Items
                Dim mqp As MonitoringQualPercentData = TryCast(o, MonitoringQualPercentData)
                If mqp Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0375", "Error in typcasting child of a MonitorQualification to MonitoringQualificationPercent object.")
                    Return Nothing
                End If
                ' in evaluating the peaking end date criteria we look for the earliest year whose percentage is above 20
                If mqp.Yr1PercentageValue_.GetValueOrDefault > 20 Then
                    If Not min.HasValue OrElse mqp.Yr1QualificationDataYear_.GetValueOrDefault < min.GetValueOrDefault Then min = mqp.Yr1QualificationDataYear_
                End If
                If mqp.Yr2PercentageValue_.GetValueOrDefault > 20 Then
                    If Not min.HasValue OrElse mqp.Yr2QualificationDataYear_.GetValueOrDefault < min.GetValueOrDefault Then min = mqp.Yr2QualificationDataYear_
                End If
                If mqp.Yr3PercentageValue_.GetValueOrDefault > 20 Then
                    If Not min.HasValue OrElse mqp.Yr3QualificationDataYear_.GetValueOrDefault < min.GetValueOrDefault Then min = mqp.Yr3QualificationDataYear_
                End If
                ' This tracks the latest year any row covers, for the end date check that follows.
                If mqp.Yr3QualificationDataYear_.GetValueOrDefault > maxQualYear Then maxQualYear = mqp.Yr3QualificationDataYear_.GetValueOrDefault
                If mqp.AveragePercentValue_.GetValueOrDefault > 10 Then
                    If min.HasValue Then
                        If mqp.Yr3QualificationDataYear_.GetValueOrDefault >= min.GetValueOrDefault Then Continue For
                    End If
                    min = mqp.Yr3QualificationDataYear_
                End If
            Next

            ' An existing end date in a year after every row's Yr3 year is kept as it is.
            ' Calculated dates apply only within the years the data covers.
            If Not String.IsNullOrEmpty(qualData.EndDate) AndAlso maxQualYear < qualData.EndDate_.Year Then Return qualData.EndDate_

            If min.HasValue Then
                ' Seasonal peaking ends on the ozone season end date of the end year, taken as a
                ' date only. Peaking ends on 31 December of that year.
                If qualData.QualificationTypeCode = QualTypeCodeType.SeasonalPeaking Then
                    Return CalendarRoutines.OzoneSeasonEndDate(min.GetValueOrDefault).Date
                Else
                    Return New Date(min.GetValueOrDefault, 12, 31)
                End If
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' The end year is the earliest slot year with a percent below 85. A row whose average is
        ''' below 90 offers its Yr3 year when that is earlier. Example: slots of 95, 92 and 80 end
        ''' in the year of the 80 slot. Slots of 88, 89 and 89 average 88.7, which ends in the Yr3
        ''' year.
        ''' </summary>
        Private Function GasFiringEndDate(ByVal qualData As MonitoringQualificationData) As Date?
            If qualData Is Nothing Then Return Nothing
            Dim min As Integer? = Nothing
            Dim maxQualYear As Integer = 0
            For Each o As Object In qualData.Items
                Dim mqp As MonitoringQualPercentData = TryCast(o, MonitoringQualPercentData)
                If mqp Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0376", "Error in typcasting child of a MonitorQualification to MonitoringQualificationPercent object.")
                    Return Nothing
                End If
                ' check load data - all three years, then check the average value
                If mqp.Yr1PercentageValue_.GetValueOrDefault < 85 Then
                    If Not min.HasValue OrElse mqp.Yr1QualificationDataYear_.GetValueOrDefault < min.GetValueOrDefault Then min = mqp.Yr1QualificationDataYear_
                End If
                If mqp.Yr2PercentageValue_.GetValueOrDefault < 85 Then
                    If Not min.HasValue OrElse mqp.Yr2QualificationDataYear_.GetValueOrDefault < min.GetValueOrDefault Then min = mqp.Yr2QualificationDataYear_
                End If
                If mqp.Yr3PercentageValue_.GetValueOrDefault < 85 Then
                    If Not min.HasValue OrElse mqp.Yr3QualificationDataYear_.GetValueOrDefault < min.GetValueOrDefault Then min = mqp.Yr3QualificationDataYear_
                End If
                If mqp.Yr3QualificationDataYear_.GetValueOrDefault > maxQualYear Then maxQualYear = mqp.Yr3QualificationDataYear_.GetValueOrDefault
                If mqp.AveragePercentValue_.GetValueOrDefault < 90 Then
                    If min.HasValue Then
                        If mqp.Yr3QualificationDataYear_.GetValueOrDefault >= min.GetValueOrDefault Then Continue For
                    End If
                    min = mqp.Yr3QualificationDataYear_
                End If
            Next

            If Not String.IsNullOrEmpty(qualData.EndDate) AndAlso maxQualYear < qualData.EndDate_.Year Then Return qualData.EndDate_

            If min.HasValue Then Return New Date(min.GetValueOrDefault, 12, 31)
            Return Nothing
        End Function
        ''' <summary>
        ''' Retrieves the monitoring plans that contain updated versions of monitoring plans and merges the updates
        ''' </summary>
        ''' <param name="mpToUpdate">The monitoring plan to be updated</param>
        ''' <param name="qualificationUpdates">The monitoring plan that contains the updated qualification data</param>
        ''' <returns>True if the merge was successful, false if there was an error merging the data</returns>
        ''' <remarks>The qualificationUpdates plan must be an exact subset of the plan to be updated, that is, every location and qualification
        ''' in the qualificationUpdates file must be present in the plan to be updated.</remarks>
        Public Function MergeMonitoringQualifications(ByRef mpToUpdate As MonitoringPlan, ByVal qualificationUpdates As MonitoringPlan) As Boolean
            ' Merging is not all-or-nothing. A missing location, record or row sets the result to
            ' False, but every other update is still applied to mpToUpdate.
            Dim ret As Boolean = True
            If mpToUpdate Is Nothing OrElse qualificationUpdates Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0377", "Cannot merge monitoring qualification data without any monitoring plans.")
                Return False
            End If
            For Each mspUpdate As IUnitStackPipe In qualificationUpdates.UnitsStacksPipes_
                Dim mspTarget As IUnitStackPipe = mpToUpdate.FindUnitStackPipe_(mspUpdate.ID_)
                If mspTarget Is Nothing Then
                    MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0378", String.Format("Cannot find USP '{0}' in monitoring plan to update.", mspUpdate.ID_))
                    ret = False
                    Continue For
                End If
                For Each mqdUpdate As MonitoringQualificationData In mspUpdate.MonitoringQualificationData
                    Dim mqdTarget As MonitoringQualificationData = Nothing
                    For Each mqdCheck As MonitoringQualificationData In mspTarget.MonitoringQualificationData
                        ' A target record is matched by type and begin date. The first match wins.
                        If mqdCheck.QualificationTypeCode = mqdUpdate.QualificationTypeCode AndAlso mqdCheck.BeginDate = mqdUpdate.BeginDate Then
                            mqdTarget = mqdCheck
                            Exit For
                        End If
                    Next
                    If mqdTarget Is Nothing Then
                        MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0379", "Error in retriving existing monitoring qualification data to update.", _
                                                    String.Format("Qualification type: '{0}'", FirstEnumName(mqdUpdate.QualificationTypeCode)), _
                                                    String.Format("Begin Date: {0}", mqdUpdate.BeginDate.ToString))
                        ret = False
                        Continue For
                    End If
                    ' The end date is copied for every matched record, before the type filter.
                    ' Percent rows are merged only for the three evaluated types.
                    mqdTarget.EndDate = mqdUpdate.EndDate
                    Select Case mqdUpdate.QualificationTypeCode
                        Case QualTypeCodeType.GasFiring, QualTypeCodeType.Peaking, QualTypeCodeType.SeasonalPeaking
                        Case Else
                            Continue For
                    End Select

                    ' override any percent values in the existing mqd if there is an equivalent qual percent value in the update mqd
                    Dim mqpUpdate As MonitoringQualPercentData = Nothing
                    Dim mqpTarget As MonitoringQualPercentData = Nothing
                    For Each o As Object In mqdUpdate.Items
                        mqpUpdate = TryCast(o, MonitoringQualPercentData)
                        If mqpUpdate Is Nothing Then
                            MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0380", "Error in typecasting child of Monitoring Qualification Data to Monitoring Qualification Percent.")
                            ret = False
                            ' This skips only the bad item. The remaining rows of the same record
                            ' are still merged.
                            Continue For
                        End If
                        mqpTarget = Nothing
                        For Each checkItem As Object In mqdTarget.Items
                            Dim check As MonitoringQualPercentData = TryCast(checkItem, MonitoringQualPercentData)
                            ' Rows are matched by QualificationYear. The old row is removed, and
                            ' the update row object itself is appended at the end. So the row
                            ' order changes, and both plans hold the same instance.
                            If Not check Is Nothing AndAlso check.QualificationYear = mqpUpdate.QualificationYear Then
                                mqpTarget = check
                                Exit For
                            End If
                        Next
                        If Not mqpTarget Is Nothing Then mqdTarget.Items.Remove(mqpTarget)
                        mqdTarget.Items.Add(mqpUpdate)
                    Next
                Next
            Next
            Return ret
        End Function

        ''' <summary>
        ''' The minimum and maximum reported values are set only when the matching below or above
        ''' count is non-zero. Otherwise they read as 0.
        ''' </summary>
        Public Class LevelCountSummary
            Friend mMinReportedValue As Decimal
            Friend mUnderLowerBoundaryCount As Integer
            Friend mMaxReportedValue As Decimal
            Friend mOverUpperBoundaryCount As Integer
            Friend mHistoryStartTime As Date
            Friend mHistoryEndTime As Date
            Friend mLowerBound As Decimal
            Friend mUpperBound As Decimal
            Friend mIntervalCounts As Integer()
            Friend mInvalidCount As Integer

            ''' <summary>
            ''' DetailedIntervalCounts has intervalCount entries, either 10 or 20 in the shown
            ''' callers.
            ''' </summary>
            Friend Sub New(ByVal intervalCount As Integer)
                mUnderLowerBoundaryCount = 0
                mOverUpperBoundaryCount = 0
                mInvalidCount = 0
                ReDim mIntervalCounts(intervalCount - 1)
                For curCount As Integer = 0 To intervalCount - 1
                    mIntervalCounts(curCount) = 0
                Next
            End Sub

            Public ReadOnly Property MinimumReportedValue() As Decimal
                Get
                    Return mMinReportedValue
                End Get
            End Property

            Public ReadOnly Property BelowLowerBoundaryCount() As Integer
                Get
                    Return mUnderLowerBoundaryCount
                End Get
            End Property

            Public ReadOnly Property MaximumReportedValue() As Decimal
                Get
                    Return mMaxReportedValue
                End Get
            End Property

            Public ReadOnly Property AboveUpperBoundaryCount() As Integer
                Get
                    Return mOverUpperBoundaryCount
                End Get
            End Property

            Public ReadOnly Property HistoryStartTime() As Date
                Get
                    Return mHistoryStartTime
                End Get
            End Property

            Public ReadOnly Property HistoryEndTime() As Date
                Get
                    Return mHistoryEndTime
                End Get
            End Property

            Public ReadOnly Property DetailedIntervalCounts() As Integer()
                Get
                    Return mIntervalCounts
                End Get
            End Property

            Public ReadOnly Property InvalidDataCount() As Integer
                Get
                    Return mInvalidCount
                End Get
            End Property

            Public ReadOnly Property LowerBound() As Decimal
                Get
                    Return mLowerBound
                End Get
            End Property

            Public ReadOnly Property UpperBound() As Decimal
                Get
                    Return mUpperBound
                End Get
            End Property
        End Class

        Public Class LoadLevelCountSummary
            Inherits LevelCountSummary

            Friend mLoadCounts As Integer()

            Friend Sub New(ByVal intervalCount As Integer)
                MyBase.New(intervalCount)
                ReDim mLoadCounts(0 To 2)
                For i As Integer = 0 To 2
                    mLoadCounts(i) = 0
                Next
            End Sub

            Public Enum LoadLevelEnum As Integer
                Low = 0
                Mid = 1
                High = 2
            End Enum

            ''' <summary>
            ''' The indexer accepts only Low, Mid and High, which index 0 to 2.
            ''' </summary>
            Default Public ReadOnly Property LoadCount(ByVal loadLevel As LoadLevelEnum) As Integer
                Get
                    Return mLoadCounts(loadLevel)
                End Get
            End Property
        End Class

        Public Class RangeLevelCountSummary
            Inherits LevelCountSummary

            Friend mMEC As Decimal?
            Friend mMPC As Decimal?
            Friend mScaleTransition As Decimal?
            Friend mOverMECCount As Integer
            Friend mOverMPCCount As Integer
            Friend mUnderTransitionCount As Integer
            Friend m200PercentSubstitutionCount As Integer
            Friend mRangeCounts As Integer()

            Friend Sub New(ByVal intervalCount As Integer)
                MyBase.New(intervalCount)
                ReDim mRangeCounts(0 To 2)
                mOverMPCCount = 0
                mOverMECCount = 0
                mUnderTransitionCount = 0
                m200PercentSubstitutionCount = 0
                For i As Integer = 0 To 2
                    mRangeCounts(i) = 0
                Next
            End Sub

            Public Enum RangeLevelEnum As Integer
                Low = 0
                Mid = 1
                High = 2
            End Enum

            Default Public ReadOnly Property RangeCount(ByVal rangeLevel As RangeLevelEnum) As Integer
                Get
                    Return mRangeCounts(rangeLevel)
                End Get
            End Property

            Public ReadOnly Property MPC() As Decimal?
                Get
                    Return mMPC
                End Get
            End Property

            Public ReadOnly Property MEC() As Decimal?
                Get
                    Return mMEC
                End Get
            End Property

            Public ReadOnly Property ScaleTransition() As Decimal?
                Get
                    Return mScaleTransition
                End Get
            End Property

            Public ReadOnly Property OverMPCCount() As Integer
                Get
                    Return mOverMPCCount
                End Get
            End Property

            Public ReadOnly Property OverMECCount() As Integer
                Get
                    Return mOverMECCount
                End Get
            End Property

            Public ReadOnly Property UnderTransitionCount() As Integer
                Get
                    Return mUnderTransitionCount
                End Get
            End Property

            Public ReadOnly Property Substituted2XCount() As Integer
                Get
                    Return m200PercentSubstitutionCount
                End Get
            End Property
        End Class

        ''' <summary>
        ''' The result covers up to four quarters with operating hours, counted backwards from
        ''' endDate and looking back at most three years. Nothing is returned if any quarter fails
        ''' to load.
        ''' </summary>
        Public Function GetLoadIntervalCounts(ByVal oris As Integer, ByVal uspID As String, ByVal histLoader As HistoryDataLoader, ByVal lowerBound As Decimal, _
                                              ByVal upperBound As Decimal, ByVal endDate As Date, ByVal beginDate As Date?) As LoadLevelCountSummary

            If histLoader Is Nothing Then Return Nothing

            'Set loadInterval
            Dim loadInterval As Decimal = upperBound - lowerBound

            Dim curInterval As Integer = 0

            'Set intervalCountSize
            Dim intervalCountSize As Integer = 0

            ' A span of 10 or less is split into 10 detailed intervals, and a wider span into 20.
            If ((upperBound - lowerBound) <= 10) Then

                intervalCountSize = 10

            Else

                intervalCountSize = 20

            End If

            Dim loadCountSummary As New LoadLevelCountSummary(intervalCountSize)

            loadCountSummary.mLowerBound = lowerBound
            loadCountSummary.mUpperBound = upperBound

            'End time of evaluation period
            Dim historyEndTime As Date = CalendarRoutines.CurrentIntegralTime(endDate, 3600, False)


            Dim historyStartTime As Date
            'Start time of evaluation period

            If (Not beginDate Is Nothing) AndAlso (CDate(beginDate) >= historyEndTime.AddHours(-3 * 365 * 24)) Then
                historyStartTime = CalendarRoutines.CurrentIntegralTime(CDate(beginDate), 3600, False)
            Else
                historyStartTime = historyEndTime.AddHours(-3 * 365 * 24 + 1)
            End If

            loadCountSummary.mHistoryEndTime = historyEndTime
            ' The start time begins equal to the end and moves back as each quarter is processed.
            loadCountSummary.mHistoryStartTime = historyEndTime

            Dim qtrCount As Integer = 0

            'We want to do 4 quarters
            Dim tempStartTime As Date = CalendarRoutines.GetFirstDateInQuarter(historyEndTime)

            ' Quarters with no qualifying operating hour do not count towards the four, so the
            ' search goes further back until four operating quarters are found or the start
            ' quarter is passed.
            Do While qtrCount < 4 AndAlso tempStartTime >= CalendarRoutines.GetFirstDateInQuarter(historyStartTime)

                Dim opHours As DPANumeric(Of TermiteDecimal) = Nothing
                Dim pct As DPANumeric(Of TermiteDecimal) = Nothing

                'Start getting or calculating counts
                Try

                    'Get the operating time and the percent of rated capacity for the quarter
                    opHours = TryCast(histLoader.LoadHourlyData(oris, uspID, tempStartTime, CalendarRoutines.GetLastDateTimeInQuarter(tempStartTime), "BQAM-0406", _
                                                                   False, HistoryLoadableHourlyParameter.Unit_Time, Nothing), DPANumeric(Of TermiteDecimal))
                    pct = TryCast(histLoader.LoadHourlyData(oris, uspID, tempStartTime, CalendarRoutines.GetLastDateTimeInQuarter(tempStartTime), "BQAM-0407", _
                                                                   False, HistoryLoadableHourlyParameter.Unit_Load, Nothing),  _
                                   DPANumeric(Of TermiteDecimal))


                Catch ex As Exception
                    opHours = Nothing
                    pct = Nothing
                End Try

                Dim isGoodData As Boolean = False
                If (Not opHours Is Nothing) AndAlso (Not pct Is Nothing) Then
                    Dim curTestDate As Date = CalendarRoutines.CurrentIntegralTime(opHours.EndDate, 3600, False)
                    Do While curTestDate >= opHours.BeginDate

#Region " * * * process good data * * *"

                        ' Only hours with positive operating time inside the window are counted. A
                        ' missing percent reads as 0, so it is counted as below the lower bound
                        ' whenever that bound is positive.
                        If (opHours.GetValue(curTestDate).GetValueOrDefault > 0) AndAlso (curTestDate >= historyStartTime) AndAlso (curTestDate <= historyEndTime) Then

                            Dim thePct As Decimal = pct.GetValue(curTestDate).GetValueOrDefault

                            isGoodData = True
                            If (thePct < lowerBound) Then
                                If ((loadCountSummary.mUnderLowerBoundaryCount = 0) OrElse (thePct < loadCountSummary.mMinReportedValue)) _
                               Then
                                    loadCountSummary.mMinReportedValue = thePct
                                End If
                                loadCountSummary.mUnderLowerBoundaryCount += 1
                            ElseIf (thePct > upperBound) Then
                                If ((loadCountSummary.mOverUpperBoundaryCount = 0) OrElse (thePct > loadCountSummary.mMaxReportedValue)) _
                               Then
                                    loadCountSummary.mMaxReportedValue = thePct
                                End If
                                loadCountSummary.mOverUpperBoundaryCount += 1
                            Else

#Region "Now, put the data into one of the three simple bins"
                                ' The bins are inclusive at the top. Example: with bounds 20 and
                                ' 100, the span is 80, values up to 44 are Low, values up to 68
                                ' are Mid, and the rest are High.
                                If (CDbl(thePct) <= CDbl(lowerBound) + 0.3 * CDbl(loadInterval)) Then
                                    loadCountSummary.mLoadCounts(LoadLevelCountSummary.LoadLevelEnum.Low) += 1
                                ElseIf (CDbl(thePct) <= CDbl(lowerBound) + 0.6 * CDbl(loadInterval)) Then
                                    loadCountSummary.mLoadCounts(LoadLevelCountSummary.LoadLevelEnum.Mid) += 1
                                Else
                                    loadCountSummary.mLoadCounts(LoadLevelCountSummary.LoadLevelEnum.High) += 1
                                End If
#End Region

#Region "Now, put the data into one of the detailed interval counts"
                                curInterval = 0

                                ' This finds the first interval whose upper edge is at or above
                                ' the value. Example: with bounds 20 and 100 and 20 intervals of
                                ' 4, a value of 45 lands in index 6, and a value equal to the
                                ' lower bound lands in 0.
                                Do Until CDbl(thePct) <= (CDbl(lowerBound) + (CDbl(curInterval + 1) / CDbl(intervalCountSize) * CDbl(loadInterval)))
                                    curInterval += 1
                                Loop
                                If (curInterval >= intervalCountSize) Then 'This situation should not occur, but in case it does....
                                    curInterval = intervalCountSize - 1
                                End If
#End Region

                                loadCountSummary.mIntervalCounts(curInterval) += 1
                            End If


                        Else

                            'bypass this value.... either it was out of date range - too old or future in time,
                            'or else the unit was not operating
                        End If


#End Region

                        curTestDate = curTestDate.AddHours(-1)
                    Loop        'End of formal hour-by-hour check

                Else

                    ' One quarter that fails to load discards the counts from all quarters already
                    ' processed.
                    MessageRaising.RaiseMessage(SeverityLevel.CriticalError, "BQAM-0408", String.Format("Unable to retrieve load data for '{0}'.", uspID))
                    Return Nothing

                End If


                If isGoodData Then qtrCount += 1

#Region "Done with this quarter, set to prior quarter, if needed reset to extend  the analysis further back in time"
                'Set up to start in next quarter
                If (tempStartTime >= historyStartTime) Then

                    ' The reported start is the earliest quarter start reached, but never before
                    ' the window start.
                    loadCountSummary.mHistoryStartTime = tempStartTime

                Else

                    loadCountSummary.mHistoryStartTime = historyStartTime

                End If

                tempStartTime = CalendarRoutines.GetFirstDateInPreviousQuarter(tempStartTime)

#End Region

            Loop        'End of quarters to run for.... quarter count<4 loop

            Return loadCountSummary

        End Function

        ''' <summary>
        ''' Values are binned from 0 to fullRange. The MPC, MEC and transition counts are kept
        ''' separately, and a single hour can add to several of them as well as to a bin.
        ''' </summary>
        Public Function GetRangeIntervalCounts(ByVal oris As Integer, ByVal uspID As String, ByVal histParam As HistoryLoadableHourlyParameter, ByVal histLoader As HistoryDataLoader, _
                                              ByVal mec As Decimal?, ByVal mpc As Decimal?, ByVal transition As Decimal?, ByVal fullRange As Decimal, ByVal endDate As Date, _
                                              beginDate As Date?) As RangeLevelCountSummary

            If histLoader Is Nothing Then Return Nothing

            ' Only these hourly parameters are accepted. Any other returns Nothing with a message.
            ' The history holds no opacity, SO2 mass rate, SO2 2-hour or stack heat input
            ' parameters, so those of the older list have no counterpart here.
            If histParam <> HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC AndAlso _
                histParam <> HistoryLoadableHourlyParameter.O2Dry_ValueWithMC AndAlso _
                histParam <> HistoryLoadableHourlyParameter.O2Wet_ValueWithMC AndAlso _
                histParam <> HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC AndAlso _
                histParam <> HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC AndAlso _
                histParam <> HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC AndAlso _
                histParam <> HistoryLoadableHourlyParameter.PMconc_ValueWithMC Then
                MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0409", String.Format("{0} is not a history param for range evaluations.", histParam.ToString))
                Return Nothing
            End If

            'Set loadInterval
            Dim loadInterval As Decimal = fullRange


            'Set intervalCountSize
            Dim intervalCountSize As Integer = 0

            ' Only opacity with a range of 10 or less would use 10 intervals; the history holds
            ' no opacity, so all cases use 20.
            intervalCountSize = 20

            Dim rangeCountSummary As New RangeLevelCountSummary(intervalCountSize)

            rangeCountSummary.mLowerBound = 0.0
            rangeCountSummary.mUpperBound = fullRange
            rangeCountSummary.mMPC = mpc
            rangeCountSummary.mMEC = mec
            rangeCountSummary.mScaleTransition = transition

            'End time of evaluation period
            Dim historyEndTime As Date = CalendarRoutines.CurrentIntegralTime(endDate, 3600, False)


            Dim historyStartTime As Date
            'Start time of evaluation period

            If (Not beginDate Is Nothing) AndAlso (CDate(beginDate) >= historyEndTime.AddHours(-365 * 24 + 24)) Then
                historyStartTime = CalendarRoutines.CurrentIntegralTime(CDate(beginDate), 3600, False)
            Else
                historyStartTime = historyEndTime.AddHours(-365 * 24 + 24)
            End If

            rangeCountSummary.mHistoryEndTime = historyEndTime
            rangeCountSummary.mHistoryStartTime = historyEndTime

            Dim qtrCount As Integer = 0

            'We want to do 4 quarters
            Dim tempStartTime As Date = CalendarRoutines.GetFirstDateInQuarter(historyEndTime)

            Do While qtrCount < 4 AndAlso tempStartTime >= CalendarRoutines.GetFirstDateInQuarter(historyStartTime)

                Dim myRateF As DPANumeric(Of TermiteDecimalMC) = Nothing

                'Start getting or calculating counts
                Try

                    'Get the hourly values of the parameter for the quarter
                    myRateF = TryCast(histLoader.LoadHourlyData(oris, uspID, tempStartTime, CalendarRoutines.GetLastDateTimeInQuarter(tempStartTime), "BQAM-0410", _
                                                                   True, histParam, Nothing), DPANumeric(Of TermiteDecimalMC))

                Catch ex As Exception
                    myRateF = Nothing
                End Try

                Dim isGoodData As Boolean = False
                If Not myRateF Is Nothing Then
                    Dim curTestDate As Date = CalendarRoutines.CurrentIntegralTime(myRateF.EndDate, 3600, False)
                    Do While curTestDate >= myRateF.BeginDate

                        Dim curVMC As TermiteDecimalMC = myRateF.GetVMC_DecimalMC(curTestDate)
                        ' Hours with a down monitor code, or outside the window, are skipped
                        ' entirely. Every other hour marks the quarter as having data, even if the
                        ' hour is then counted as invalid.
                        If Not MCFunctions.IsMonitorCodeDown(curVMC.MC) AndAlso curTestDate >= historyStartTime AndAlso curTestDate <= historyEndTime Then

                            isGoodData = True

                            'We have a VMC we must check for an ok value
                            If Not MCFunctions.IsMonitorCodeGood(curVMC.MC) OrElse MCFunctions.IsMonitorCodeSubstitutedData(curVMC.MC) Then
                                'Tag as invalid VMC
                                rangeCountSummary.mInvalidCount += 1

                            Else

                                Dim thePct As Decimal? = curVMC.GetValueOrDefault()

                                ' Each threshold is counted only when it is given, and the
                                ' comparisons are strict.
                                If mpc.HasValue AndAlso (thePct > mpc) Then
                                    rangeCountSummary.mOverMPCCount += 1
                                End If

                                If mec.HasValue AndAlso (thePct > mec) Then
                                    rangeCountSummary.mOverMECCount += 1
                                End If

                                If transition.HasValue AndAlso (thePct < transition) Then
                                    rangeCountSummary.mUnderTransitionCount += 1
                                End If

                                If curVMC.MC = MCFunctions.MCEnum.Missing2xSubstitutionUsed OrElse _
                                    curVMC.MC = MCFunctions.MCEnum.MissingNormalized2XSubUsed Then
                                    rangeCountSummary.m200PercentSubstitutionCount += 1
                                End If

                                If (thePct > fullRange) Then
                                    If ((rangeCountSummary.mOverUpperBoundaryCount = 0) OrElse (thePct > rangeCountSummary.mMaxReportedValue)) _
                                               Then
                                        rangeCountSummary.mMaxReportedValue = thePct
                                    End If
                                    rangeCountSummary.mOverUpperBoundaryCount += 1
                                Else

#Region "Now, put the data into one of the three simple bins"
                                    ' These bins are exclusive at the top, unlike the load bins.
                                    ' Example: with a range of 500, values below 100 are Low,
                                    ' values below 400 are Mid, and 400 up to 500 is High.
                                    If thePct < fullRange * 0.2 Then
                                        rangeCountSummary.mRangeCounts(RangeLevelCountSummary.RangeLevelEnum.Low) += 1
                                    ElseIf thePct < fullRange * 0.8 Then
                                        rangeCountSummary.mRangeCounts(RangeLevelCountSummary.RangeLevelEnum.Mid) += 1
                                    Else
                                        rangeCountSummary.mRangeCounts(RangeLevelCountSummary.RangeLevelEnum.High) += 1
                                    End If
#End Region

#Region "Now, put the data into one of the detailed interval counts"
                                    Dim curInterval As Integer = 0
                                    ' Example: with a range of 500 and 20 intervals of 25, a value
                                    ' of 130 lands in index 5. A value of exactly 500 runs to
                                    ' index 20 and is clamped to 19. With a range of 0, the search
                                    ' is skipped and index 0 is used.
                                    If fullRange <> 0 Then
                                        Do Until thePct < fullRange * (curInterval + 1) / intervalCountSize
                                            curInterval += 1
                                        Loop
                                    End If
                                    If (curInterval >= intervalCountSize) Then 'This situation should not occur, but in case it does....
                                        curInterval = intervalCountSize - 1
                                    End If
#End Region

                                    rangeCountSummary.mIntervalCounts(curInterval) += 1
                                End If

                            End If

                        Else

                            'bypass this value.... either it was out of date range - too old or future in time,
                            'or else the monitor was down
                        End If

                        curTestDate = curTestDate.AddHours(-1)
                    Loop        'End of formal hour-by-hour check

                Else

                    ' One quarter that fails to load discards all counts gathered so far.
                    MessageRaising.RaiseMessage(SeverityLevel.Severe, "BQAM-0411", String.Format("Unable to retrieve load data '{0}'.", uspID))
                    Return Nothing

                End If

                If isGoodData Then qtrCount += 1

#Region "Done with this quarter, set to prior quarter, if needed reset to extend  the analysis further back in time"
                'Set up to start in next quarter
                If (tempStartTime >= historyStartTime) Then

                    rangeCountSummary.mHistoryStartTime = tempStartTime

                Else

                    rangeCountSummary.mHistoryStartTime = historyStartTime

                End If

                tempStartTime = CalendarRoutines.GetFirstDateInPreviousQuarter(tempStartTime)

#End Region

            Loop        'End of quarters to run for.... quarter count<4 loop

            Return rangeCountSummary

        End Function

    End Module

End Namespace
