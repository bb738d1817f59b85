''' <summary>
''' Windows form that builds a monthly AER report file for one approval and month, writes it to a
''' chosen folder and can upload it by FTP. Setup must be called first to supply the data-interface
''' wrapper, the configuration, the approval ID and the month, and it enables Create only when all
''' of them are usable. Create checks the folder and email, then calls CreateReportRecords, which
''' loads the month's data while passing this form as the IProgress sink and adds HH, SS, RD and EOF
''' records in that order. After a successful write, Submit is enabled only when FTP settings exist,
''' and it checks for a name clash on the server before uploading. Folder, email and the
''' invalid-value checkbox are saved to My.Settings as they change, so they carry into the next
''' session.
''' </summary>
Public Class ReportCreate
    Implements Common.General.IProgress

#Region "Constants"
    ''' <summary>
    ''' Used both to round availability percentages and as their declared decimal places, so the
    ''' rounded value and its printed precision always agree, e.g. 97.456 is written as 97.46.
    ''' </summary>
    Private Const cDecimalPlacesForPctAvailability As Integer = 2
#End Region

#Region "Local Members"
    ''' <summary>
    ''' Supplied by Setup; used to load data, to get each PID's format string for decimal places,
    ''' and to read the selected site ID that controls the rolling-average qualifier text.
    ''' </summary>
    Private mDI As Common.CedarAxBridge.DIWrapper
    ''' <summary>
    ''' Also the key into mConfiguration; Setup disables Create when the configuration has no entry
    ''' for it.
    ''' </summary>
    Private mApprovalID As Integer ' The approval number to upload data for.
    ''' <summary>
    ''' Keyed by approval ID; CreateReportRecords walks the Stations of the entry for mApprovalID in
    ''' both of its record passes.
    ''' </summary>
    Private mConfiguration As AERConfigDefs.AERConfigurationDictionary
    ''' <summary>
    ''' Goes into the HH record's DataMonth and, formatted as yyyyMM, into the output file name.
    ''' </summary>
    Private mReportMonth As DateTime
#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Revision choices 1 to 3 are offered with the first selected, so the file name revision
    ''' defaults to 01 unless the user picks or types another. The progress label and bar stay
    ''' hidden until a build runs, and Submit stays disabled until a file has been written.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        cmbRevision.Items.Clear()
        cmbRevision.Items.Add("1")
        cmbRevision.Items.Add("2")
        cmbRevision.Items.Add("3")
        cmbRevision.SelectedIndex = 0
        Label5.Visible = False
        ProgressBar1.Visible = False
        cmdSubmit.Enabled = False
        ' Folder, checkbox and email are restored from settings; setting Checked raises
        ' CheckedChanged only when the value differs from the designer default, and the handler
        ' then saves the same value back.
        txtSubmissionFolder.Text = My.Settings.SubmissionFolder
        chkReportInvalidValues.Checked = My.Settings.ReportInvalidNumericValues
        txtEmail.Text = My.Settings.HHEmail
    End Sub
#End Region

#Region "Public Interface"
    ''' <summary>
    ''' Sets the class up for upload of AER data to the mainframe.
    ''' </summary>
    ''' <param name="di">The Data Interface Wrapper</param>
    ''' <param name="config">The AER Configuration Dictionary (approvals and stations)</param>
    ''' <param name="appID">The AER approval ID (e.g. 1001)</param>
    ''' <param name="reportMonth">The month to be uploaded as the first of the month (e.g. 01MAR2012)</param>
    ''' <remarks></remarks>
    Public Sub Setup(ByVal di As Common.CedarAxBridge.DIWrapper, ByVal config As AERConfigDefs.AERConfigurationDictionary, ByVal appID As Integer, ByVal reportMonth As DateTime)
        ' Each call replaces all four inputs, so the form can be reused for another approval or
        ' month without being recreated.
        mDI = di
        mConfiguration = config
        mApprovalID = appID
        mReportMonth = reportMonth
        ' Clears the previous output path and comment, and disables Submit, so Preview and Submit
        ' cannot act on a file built for an earlier approval or month.
        txtFileName.Text = ""
        txtComments.Text = ""
        cmdSubmit.Enabled = False
        ' Create is enabled only when the wrapper exists and reports a good setup and the
        ' configuration holds the approval, which keeps CreateReportRecords from indexing
        ' mConfiguration with a missing key.
        If mDI Is Nothing OrElse Not mDI.SetupIsOK OrElse config Is Nothing OrElse Not config.ContainsKey(mApprovalID) Then
            cmdCreate.Enabled = False
        Else
            cmdCreate.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Acknowledges the end of the processing.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Done() Implements Common.General.IProgress.Done
        'Do Nothing
    End Sub

    ''' <summary>
    ''' Updates the progress of the data upload.
    ''' </summary>
    ''' <param name="currentProgress">Current value of the progress.</param>
    ''' <param name="maxProgress">Maximum value of the progress.</param>
    ''' <remarks></remarks>
    Public Sub UpdateProgress(ByVal currentProgress As Integer, ByVal maxProgress As Integer) Implements Common.General.IProgress.UpdateProgress
        ' A negative value shows 0 and a value above the maximum shows 100; otherwise the bar
        ' shows a percentage of the maximum, e.g. 37 of 50 gives 74.
        If currentProgress < 0 Then
            ProgressBar1.Value = 0
        ElseIf currentProgress > maxProgress Then
            ProgressBar1.Value = 100
        Else
            ' The / operator divides as Double before CInt rounds half to even, so 1 of 8 gives
            ' 12.5, which becomes 12, and 3 of 8 gives 37.5, which becomes 38.
            Dim perCentDone As Integer = CInt(100 * currentProgress / maxProgress)
            ProgressBar1.Value = perCentDone
            ' Update repaints at once, because the load runs on the UI thread inside the Create
            ' click handler and no paint messages are processed until it returns.
            ProgressBar1.Update()
        End If
    End Sub

    ''' <summary>
    ''' Updates the progress of the data upload.
    ''' </summary>
    ''' <param name="currentProgress">Current value of the progress</param>
    ''' <param name="maxProgress">Maximum value of the progress.</param>
    ''' <param name="description">Description of the progress.</param>
    ''' <remarks></remarks>
    Public Sub UpdateProgress(ByVal currentProgress As Integer, ByVal maxProgress As Integer, ByVal description As String) Implements Common.General.IProgress.UpdateProgress
        ' The description is painted before the bar moves; the clamping and percentage rules then
        ' match the two-argument overload.
        Label5.Text = description
        Label5.Update()
        If currentProgress < 0 Then
            ProgressBar1.Value = 0
        ElseIf currentProgress > maxProgress Then
            ProgressBar1.Value = 100
        Else
            Dim perCentDone As Integer = CInt(100 * currentProgress / maxProgress)
            ProgressBar1.Value = perCentDone
            ProgressBar1.Update()
        End If
    End Sub
#End Region

#Region "UI"
    Private Sub cmdFolderBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFolderBrowse.Click
        ' The dialog opens at the current folder only when it exists; otherwise it keeps its own
        ' default starting path.
        If IO.Directory.Exists(txtSubmissionFolder.Text) Then
            FolderBrowserDialog1.SelectedPath = txtSubmissionFolder.Text
        End If
        ' Any result except Cancel is accepted, and the chosen folder is saved to settings
        ' straight away, without waiting for Validated.
        If FolderBrowserDialog1.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            txtSubmissionFolder.Text = FolderBrowserDialog1.SelectedPath
            My.Settings.SubmissionFolder = txtSubmissionFolder.Text
            My.Settings.Save()
        End If
    End Sub

    Private Sub txtSubmissionFolder_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSubmissionFolder.Validating
        ' An empty box passes here, but Create still rejects it because Directory.Exists is False
        ' for an empty path; a non-empty, non-existent path cancels the validation and keeps focus
        ' in the box.
        If txtSubmissionFolder.Text <> "" Then
            If Not IO.Directory.Exists(txtSubmissionFolder.Text) Then
                MsgBox("Invalid directory", MsgBoxStyle.Exclamation, Application.ProductName)
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub txtSubmissionFolder_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubmissionFolder.Validated
        ' Only non-empty text is saved, so clearing the box leaves the previously saved folder in
        ' settings.
        If txtSubmissionFolder.Text <> "" Then
            My.Settings.SubmissionFolder = txtSubmissionFolder.Text
            My.Settings.Save()
        End If
    End Sub

    Private Sub txtEmail_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtEmail.Validating
        ' Setting e.Cancel keeps focus in the box until the address is 99 characters or fewer.
        If txtEmail.Text.Length > 99 Then
            MsgBox("99 character e-mail address limit exceeded.", MsgBoxStyle.Exclamation, Application.ProductName)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtEmail_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.Validated
        ' Saved even when empty. CreateReportRecords reads the address from My.Settings, not from
        ' this box, so the saved value is what goes into the HH record.
        My.Settings.HHEmail = txtEmail.Text
        My.Settings.Save()
    End Sub

    Private Sub txtComments_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtComments.Validating
        ' The comment is not persisted; CreateReportRecords reads it from the box into the HH
        ' MonthlyReviewComment at build time.
        If txtComments.Text.Length > 2000 Then
            MsgBox("2000 character comment limit exceeded.", MsgBoxStyle.Exclamation, Application.ProductName)
            e.Cancel = True
        End If
    End Sub

    Private Sub chkReportInvalidValues_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkReportInvalidValues.CheckedChanged
        ' Persisted on every change; the build itself reads the checkbox state, not the setting.
        My.Settings.ReportInvalidNumericValues = chkReportInvalidValues.Checked
        My.Settings.Save()
    End Sub

    Private Sub cmbRevision_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRevision.TextChanged
        ' Non-numeric text, or a number outside 0 to 99, is reset to "1". The reset raises
        ' TextChanged again, and "1" then passes. The 0 to 99 range matches the two-digit revision
        ' field in the file name.
        If Not IsNumeric(cmbRevision.Text) Then
            MsgBox("Invalid Revision", MsgBoxStyle.Exclamation, Application.ProductName)
            cmbRevision.Text = "1"
        Else
            Dim i As Integer = CInt(cmbRevision.Text)
            If i < 0 OrElse i > 99 Then
                MsgBox("Invalid Revision", MsgBoxStyle.Exclamation, Application.ProductName)
                cmbRevision.Text = "1"
            End If
        End If
    End Sub

    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        ' Opens whatever path is in txtFileName with its associated application; a False result
        ' from the helper only produces an informational message.
        If Not Common.General.UtilityMethods.OpenFileWithApp(txtFileName.Text, 0) Then
            MsgBox(String.Format("Unable to open {0}.", txtFileName.Text), MsgBoxStyle.Information, Application.ProductName)
        End If

    End Sub

    Private Sub cmdCreate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCreate.Click
        ' Both checks run before any UI is switched into the busy state, so an early exit has
        ' nothing to restore.
        If Not (IO.Directory.Exists(txtSubmissionFolder.Text)) Then
            MsgBox("Folder is not valid.", MsgBoxStyle.Critical, Application.ProductName)
            Exit Sub
        End If

        If String.IsNullOrEmpty(txtEmail.Text) Then
            MsgBox("Email is required.", MsgBoxStyle.Critical, Application.ProductName)
            Exit Sub
        End If

        ' Busy cursor and progress display stay on for the whole synchronous build; clearing the
        ' file name means a failed build leaves no stale path for Preview or Submit.
        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        ProgressBar1.Visible = True
        Label5.Visible = True
        txtFileName.Text = ""

        Dim records As AERReportDefs.AERRecords = Nothing
        ' CreateReportRecords sets records by reference and returns whether every record was
        ' added; the two results are handled separately below.
        Dim complete As Boolean = CreateReportRecords(records)

        ' Nothing means the build stopped, so no file is written. A non-Nothing report with
        ' complete False is still written, after the user is told it has errors.
        If records Is Nothing Then
            MsgBox("Error in creating report records.", MsgBoxStyle.Critical, Application.ProductName)
        Else
            If Not complete Then
                MsgBox("File created with errors.", MsgBoxStyle.Information, Application.ProductName)
            End If

            ' WriteToFile reports success as a Boolean; the displayed path joins the folder and
            ' the report's own FileName with a backslash.
            If records.WriteToFile(txtSubmissionFolder.Text) Then
                txtFileName.Text = String.Format("{0}\{1}", txtSubmissionFolder.Text, records.FileName)
                ' Upload is offered only when both FTP site and FTP user are configured; the
                ' password is not checked here.
                If Not String.IsNullOrEmpty(My.Settings.FTPSite) AndAlso Not String.IsNullOrEmpty(My.Settings.FTPUser) Then
                    cmdSubmit.Enabled = True
                Else
                    cmdSubmit.Enabled = False
                End If
            Else
                MsgBox("Error in writing file.", MsgBoxStyle.Critical, Application.ProductName)
            End If
        End If

        ' Every branch after the busy state falls through to here, so the progress display and
        ' cursor are restored whether or not the file was built.
        Label5.Visible = False
        ProgressBar1.Visible = False
        Me.Cursor = Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Builds records in a fixed order: HH header, SS station statuses, RD interval data with
    ''' availability per detail, then the EOF trailer. Returns True only when every record was added.
    ''' report is set to Nothing on failures that end the build, and the caller treats Nothing as
    ''' "no file".
    ''' </summary>
    Private Function CreateReportRecords(ByRef report As AERReportDefs.AERRecords) As Boolean
        ' Starts True and is cleared only by failures on single records, which are reported but
        ' let the build continue; failures that end the build return False directly.
        Dim complete As Boolean = True
        report = New AERReportDefs.AERRecords
        Dim aerData As AERDataImport.AERData = Nothing
        Try
            UpdateProgress(0, 100, "Loading Data...")
            ' This form is passed as the IProgress sink so the loader can move the bar. An
            ' exception here, or a Nothing result below, ends the build with report set to
            ' Nothing.
            aerData = AERDataImport.LoadData(mDI, mConfiguration(mApprovalID), mReportMonth, Me)
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Critical, "AER-0015", ex.Message)
            report = Nothing
            Return False
        End Try
        If aerData Is Nothing Then
            report = Nothing
            Return False
        Else
            Try
                ' The HH record needs an acknowledgement address from settings; without one the
                ' build stops with a warning before any record is added.
                If String.IsNullOrEmpty(My.Settings.HHEmail) Then
                    Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Warning, "AER-0016", "Email address for file receipt/processing acknowledgement not set.")
                    Return False
                End If

                ' The header is added first. If AddNew returned something other than an HHRecord,
                ' TryCast would give Nothing and the first member access would throw into the
                ' Catch below.
                With TryCast(report.AddNew(AERReportDefs.TransactionTypeEnum.HH), AERReportDefs.HHRecord)
                    .ApprovalID = mApprovalID
                    .DataMonth = mReportMonth
                    .MonthlyReviewComment = txtComments.Text
                    .SubmittalDate = DateTime.Now
                    .EMailAddress = My.Settings.HHEmail
                    ' The approval ID is zero-padded to 8 digits, then the month as yyyyMM, then
                    ' the revision as 2 digits; approval 1001, March 2012, revision 1 gives
                    ' 00001001-201203-01.
                    .FileName = String.Format("{0:00000000}-{1:yyyyMM}-{2:00}", mApprovalID, mReportMonth, CInt(cmbRevision.Text))
                End With
            Catch ex As Exception
                Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Critical, "AER-0017", ex.Message)
                report = Nothing
                Return False
            End Try

            ' Captured once so every RD record in this build uses the same rule for reporting
            ' values with bad monitor codes.
            Dim reportInvalidValues As Boolean = chkReportInvalidValues.Checked
            'report all data's status.
            Try
                ' First pass: status records for every station are added before the second pass
                ' adds any RD record.
                For Each stationConfig As AERConfigDefs.AERStationConfiguration In mConfiguration(mApprovalID).Stations
                    ' Stations without a status definition are skipped here and in the data pass
                    ' as well.
                    If Not stationConfig.StationStatusDefinition Is Nothing Then
                        Dim stationID As Integer = stationConfig.StationStatusDefinition.StationID
                        Dim statusPID As Integer = stationConfig.StationStatusDefinition.PID(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                        ' A PID of zero means no status point is configured; the status data also
                        ' has to be present in the loaded data.
                        If statusPID <> 0 AndAlso aerData.StationStatusPCData.ContainsKey(statusPID) Then
                            Dim status As Common.General.PCFunctions.PCEnum
                            ' SummarizePCRuns returns a SortedList keyed by time, so the loops
                            ' below visit status times in ascending order.
                            Dim summarizedStatus As SortedList(Of DateTime, Common.General.PCFunctions.PCEnum) = AERDataImport.SummarizePCRuns(aerData.StationStatusPCData(statusPID))
                            ' Holds the last code written for this station, so SS records are
                            ' added only where the code changes. Codes A, A, B at 00:00, 05:00 and
                            ' 09:00 give records at 00:00 and 09:00 only.
                            Dim currentDescription As Nullable(Of AERReportDefs.AERTable1Enum) = Nothing
                            ' Both branches build the same sequence of records. When the status
                            ' PID also has AER data point data, each record also gets that point's
                            ' comment at its time, and each add is wrapped so one failure only
                            ' marks the report incomplete.
                            If Not aerData.DataPointData.ContainsKey(statusPID) Then
                                For Each dt As DateTime In summarizedStatus.Keys
                                    status = summarizedStatus(dt)
                                    Dim aerStatus As Nullable(Of AERReportDefs.AERTable1Enum) = PCMCConversions.PCToAERTable1Enum(status)
                                    ' A PC with no table 1 mapping is written as NOP, so every
                                    ' status time still has a code to compare against.
                                    If Not aerStatus.HasValue Then
                                        aerStatus = AERReportDefs.AERTable1Enum.NOP
                                    End If
                                    If Not currentDescription.HasValue OrElse currentDescription.Value <> aerStatus.Value Then
                                        With TryCast(report.AddNew(AERReportDefs.TransactionTypeEnum.SS, stationID, Nothing, Nothing, Nothing, Nothing, dt), AERReportDefs.SSRecord)
                                            .StationStatusCode = aerStatus.Value
                                        End With
                                        currentDescription = aerStatus
                                    End If
                                Next
                            Else
                                For Each dt As DateTime In summarizedStatus.Keys
                                    status = summarizedStatus(dt)
                                    Dim aerStatus As Nullable(Of AERReportDefs.AERTable1Enum) = PCMCConversions.PCToAERTable1Enum(status)
                                    If Not aerStatus.HasValue Then
                                        aerStatus = AERReportDefs.AERTable1Enum.NOP
                                    End If
                                    If Not currentDescription.HasValue OrElse currentDescription.Value <> aerStatus.Value Then
                                        Try
                                            With TryCast(report.AddNew(AERReportDefs.TransactionTypeEnum.SS, stationID, Nothing, Nothing, Nothing, Nothing, dt), AERReportDefs.SSRecord)
                                                .StationStatusCode = aerStatus.Value
                                                Dim usrComment As String = ""
                                                Dim aerValue As AERDataImport.DataPointBasic_AERData = aerData.DataPointData(statusPID).GetValue(dt)
                                                ' The comment is taken only when the point has a
                                                ' value at that time and its flagging has the
                                                ' Comment bit set; otherwise StatusComment is empty.
                                                If Not aerValue Is Nothing AndAlso (aerValue.XValueAERFlagging And AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment) <> 0 Then
                                                    usrComment = aerValue(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment)
                                                End If
                                                .StatusComment = usrComment
                                            End With
                                            ' Updated only after the record is added, so if this
                                            ' add throws, the next time with the same code tries
                                            ' to add the record again.
                                            currentDescription = aerStatus
                                        Catch ex As Exception
                                            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Critical, "AER-0018", ex.Message)
                                            complete = False
                                        End Try
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ' Any exception outside the per-record Try ends the whole build, and report is set
                ' to Nothing.
                Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Critical, "AER-0019", ex.Message)
                report = Nothing
                Return False
            End Try

            'Report all data.
            Try
                ' Second pass: for each station, every detail definition yields its
                ' interval-reporting RD records, then its availability RD records if it reports
                ' availability.
                For Each stationConfig As AERConfigDefs.AERStationConfiguration In mConfiguration(mApprovalID).Stations
                    If Not stationConfig.StationStatusDefinition Is Nothing Then
                        Dim stationID As Integer = stationConfig.StationStatusDefinition.StationID
                        Dim dataPID As Integer = 0
                        Dim mcPID As Integer = 0
                        Dim outagePID As Integer = 0
                        Dim ereportPID As Integer = 0
                        Dim editedPID As Integer = 0
                        Dim interval As AERReportDefs.AERTable3Enum = AERReportDefs.AERTable3Enum.HR_1
                        Dim summaryValue As Nullable(Of Decimal)
                        Dim vmv As AERReportDefs.AERTable2VMVEnum = AERReportDefs.AERTable2VMVEnum.Unknown
                        Dim duration As AERReportDefs.AERTable3Enum = AERReportDefs.AERTable3Enum.HR_1
                        Dim paramVal As Integer = 0
                        Dim unit As AERReportDefs.AERTable4Enum = AERReportDefs.AERTable4Enum.percent
                        Dim method As AERReportDefs.AERTable5Enum = AERReportDefs.AERTable5Enum.CEM
                        Dim analyzerCommCode As Nullable(Of AERReportDefs.AERTable6Enum)
                        Dim readingType As AERReportDefs.AERTable7Enum = AERReportDefs.AERTable7Enum.AVG
                        Dim operationalModeCode As Nullable(Of AERReportDefs.AERTable8Enum)
                        Dim dataQualityFlag As Nullable(Of AERReportDefs.AERTable10Enum)
                        Dim qualifier5 As String = ""
                        Dim qualifier7 As Nullable(Of Integer)
                        ' The per-interval operating status series for this station and interval,
                        ' looked up from IntervalOperationFlagging; Nothing means there are no
                        ' intervals to report.
                        Dim intervalOperatingStatuses As Common.General.DPA(Of AERDataImport.AERData.IntervalOperationalStatus) = Nothing

                        For Each detailDefinition As AERConfigDefs.AERConfigItem In stationConfig.ReportDetailDefinitions
                            ' The interval and data PID come from the interval-reporting settings
                            ' of this detail.
                            interval = detailDefinition.Interval(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                            dataPID = detailDefinition.PID(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                            ' The point that holds user AER annotations (analyzer code, quality
                            ' flag, comments, call reference); zero is replaced below by the data
                            ' PID itself.
                            editedPID = detailDefinition.AEREditPID
                            ' If no status series exists for this station and interval, the detail
                            ' gets no interval RD records.
                            If aerData.IntervalOperationFlagging.ContainsKey(stationID) AndAlso aerData.IntervalOperationFlagging(stationID).ContainsKey(interval) Then
                                intervalOperatingStatuses = aerData.IntervalOperationFlagging(stationID)(interval)
                            Else
                                intervalOperatingStatuses = Nothing
                            End If
                            ' The detail is also skipped when no values were loaded for its data
                            ' PID.
                            If Not intervalOperatingStatuses Is Nothing AndAlso aerData.PIDData.ContainsKey(dataPID) Then
                                mcPID = detailDefinition.MCPID(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                                outagePID = detailDefinition.DowntimePID
                                ereportPID = detailDefinition.ExceedancePID
                                If editedPID = 0 Then
                                    editedPID = dataPID
                                End If
                                vmv = detailDefinition.VMVCode(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                                duration = detailDefinition.Duration(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                                paramVal = detailDefinition.Parameter(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                                unit = detailDefinition.UnitsOfMeasurement(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                                method = detailDefinition.Method(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                                readingType = detailDefinition.ReadingType(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)

                                ' One RD record per interval whose operating status is not Off;
                                ' Off intervals produce nothing.
                                For i As Integer = 0 To intervalOperatingStatuses.Count - 1
                                    Dim status As AERDataImport.AERData.IntervalOperationalStatus = intervalOperatingStatuses.GetValue(i)
                                    'Report only good data.
                                    If status.Duration <> AERDataImport.AERData.IntervalOperationDurationEnum.Off Then
                                        'Set the operational mode code from the status.
                                        operationalModeCode = PCMCConversions.PCToAERTable8Enum(status.PC)
                                        ' A PC with no table 8 mapping is written as NOP.
                                        If Not operationalModeCode.HasValue Then
                                            operationalModeCode = AERReportDefs.AERTable8Enum.NOP
                                        End If
                                        ' All lookups for this record (sample value, annotations,
                                        ' occurrences) use this interval timestamp.
                                        Dim timeStamp As DateTime = intervalOperatingStatuses.TimestampForIndex(i)

                                        'set the sample value.
                                        Dim dataMC As Common.General.TermiteDecimalMC = aerData.PIDData(dataPID).GetVMC_DecimalMC(timeStamp)
                                        ' The analyzer comment code starts from the sample's
                                        ' monitor code and is Nothing when that code has no table
                                        ' 6 mapping.
                                        analyzerCommCode = PCMCConversions.MCToAERTable6Enum(dataMC.MC)
                                        ' The value is written only when present and either the
                                        ' invalid-value option is on or the monitor code is good;
                                        ' otherwise the sample field is left empty.
                                        If dataMC.HasValue AndAlso (reportInvalidValues OrElse Common.General.MCFunctions.IsMonitorCodeGood(dataMC.MC)) Then
                                            summaryValue = dataMC.Value
                                        Else
                                            summaryValue = Nothing
                                        End If
                                        ' A stored analyzer code on the annotation point replaces
                                        ' the derived one unless the derived code is UOL. A stored
                                        ' PAR is ignored, and the stored string must be a defined
                                        ' member name of the enum.
                                        If aerData.DataPointData.ContainsKey(editedPID) Then
                                            Dim aerValue As AERDataImport.DataPointBasic_AERData = aerData.DataPointData(editedPID).GetValue(timeStamp)
                                            If Not analyzerCommCode.HasValue OrElse analyzerCommCode.Value <> AERReportDefs.AERTable6Enum.UOL Then
                                                If Not aerValue Is Nothing AndAlso (aerValue.XValueAERFlagging And AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.AnalyzerCode) <> 0 Then
                                                    Dim storedCode As String = aerValue(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.AnalyzerCode)
                                                    If Not String.IsNullOrEmpty(storedCode) AndAlso [Enum].IsDefined(GetType(AERReportDefs.AERTable6Enum), storedCode) Then
                                                        Dim newCode As AERReportDefs.AERTable6Enum = CType([Enum].Parse(GetType(AERReportDefs.AERTable6Enum), storedCode), AERReportDefs.AERTable6Enum)
                                                        If newCode <> AERReportDefs.AERTable6Enum.PAR Then
                                                            analyzerCommCode = newCode
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' With no code yet and a good or substituted sample, the
                                        ' code comes from the MC PID's monitor code at the same
                                        ' time. The ElseIf error is raised whenever that branch
                                        ' did not run, an MC PID is configured and the sample's
                                        ' code is not good.
                                        If Not analyzerCommCode.HasValue AndAlso (Common.General.MCFunctions.IsMonitorCodeSubstitutedData(dataMC.MC) Or Common.General.MCFunctions.IsMonitorCodeGood(dataMC.MC)) AndAlso aerData.PIDData.ContainsKey(mcPID) Then
                                            Dim dataValue As Common.General.TermiteDecimalMC = aerData.PIDData(mcPID).GetVMC_DecimalMC(timeStamp)
                                            analyzerCommCode = PCMCConversions.MCToAERTable6Enum(dataValue.MC)
                                        ElseIf mcPID <> 0 AndAlso Not Common.General.MCFunctions.IsMonitorCodeGood(dataMC.MC) Then
                                            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, "AER-0020", "Substitution routines have not been applied prior to report creation.", _
                                                             New String() {String.Format("TStamp={0}", timeStamp.ToString), String.Format("PID={0}", dataPID.ToString)})
                                            complete = False
                                        End If

                                        ' PAR is applied only as a fallback when no other rule
                                        ' chose a code and the interval was only partly on.
                                        If Not analyzerCommCode.HasValue AndAlso status.Duration = AERDataImport.AERData.IntervalOperationDurationEnum.PartialOn Then
                                            analyzerCommCode = AERReportDefs.AERTable6Enum.PAR
                                        End If

                                        ' Last fallback: COM when the timestamp falls within the
                                        ' detail's COM window, both ends included.
                                        If Not analyzerCommCode.HasValue AndAlso timeStamp >= detailDefinition.COMStartDateTime AndAlso timeStamp <= detailDefinition.COMEndDateTime Then
                                            analyzerCommCode = AERReportDefs.AERTable6Enum.COM
                                        End If

                                        'Set the DataQualityFlag
                                        dataQualityFlag = Nothing
                                        ' A stored quality flag applies only when the sample is
                                        ' not down. For a good, unsubstituted sample, stored MDA,
                                        ' CTP and OTP are ignored; for any other sample, any
                                        ' defined flag is kept.
                                        If Not Common.General.MCFunctions.IsMonitorCodeDown(dataMC.MC) AndAlso aerData.DataPointData.ContainsKey(editedPID) Then
                                            Dim aerValue As AERDataImport.DataPointBasic_AERData = aerData.DataPointData(editedPID).GetValue(timeStamp)
                                            If Not aerValue Is Nothing AndAlso (aerValue.XValueAERFlagging And AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.DataQualityFlag) <> 0 Then
                                                Dim storedFlag As String = aerValue(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.DataQualityFlag)
                                                If Not String.IsNullOrEmpty(storedFlag) AndAlso [Enum].IsDefined(GetType(AERReportDefs.AERTable10Enum), storedFlag) Then
                                                    Dim newCode As AERReportDefs.AERTable10Enum = CType([Enum].Parse(GetType(AERReportDefs.AERTable10Enum), storedFlag), AERReportDefs.AERTable10Enum)
                                                    If Common.General.MCFunctions.IsMCGoodAndNotSubstituted(dataMC.MC) Then
                                                        If newCode <> AERReportDefs.AERTable10Enum.MDA AndAlso newCode <> AERReportDefs.AERTable10Enum.CTP AndAlso newCode <> AERReportDefs.AERTable10Enum.OTP Then
                                                            dataQualityFlag = newCode
                                                        End If
                                                    Else
                                                        dataQualityFlag = newCode
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' Without a stored flag, a sample that is neither down nor
                                        ' good and unsubstituted gets MDA when no outage PID is
                                        ' configured. Otherwise it gets QAA, unless a
                                        ' non-excludable outage occurrence exists at this
                                        ' timestamp, in which case it gets MDA.
                                        If Not dataQualityFlag.HasValue AndAlso Not Common.General.MCFunctions.IsMonitorCodeDown(dataMC.MC) AndAlso Not Common.General.MCFunctions.IsMCGoodAndNotSubstituted(dataMC.MC) Then
                                            If outagePID = 0 Then
                                                dataQualityFlag = AERReportDefs.AERTable10Enum.MDA
                                            Else
                                                dataQualityFlag = AERReportDefs.AERTable10Enum.QAA
                                                If aerData.OccurrenceData.ContainsKey(outagePID) AndAlso aerData.OccurrenceData(outagePID).ContainsKey(timeStamp) Then
                                                    Dim outageOccurrence As Common.CedarAxBridge.OccurrenceRecordWrapper = aerData.OccurrenceData(outagePID)(timeStamp)
                                                    If Not outageOccurrence Is Nothing AndAlso Not outageOccurrence.Excludable Then
                                                        dataQualityFlag = AERReportDefs.AERTable10Enum.MDA
                                                    End If
                                                End If
                                            End If
                                        End If

                                        With detailDefinition
                                            ' Still-unflagged, non-down samples take OTP, CTP or
                                            ' PCP from the first window that contains the
                                            ' timestamp, checked in that order, so OTP wins where
                                            ' windows overlap.
                                            If Not dataQualityFlag.HasValue AndAlso Not Common.General.MCFunctions.IsMonitorCodeDown(dataMC.MC) Then
                                                If timeStamp >= .OTPStartDateTime AndAlso timeStamp <= .OTPEndDateTime Then
                                                    dataQualityFlag = AERReportDefs.AERTable10Enum.OTP
                                                ElseIf timeStamp >= .CTPStartDateTime AndAlso timeStamp <= .CTPEndDateTime Then
                                                    dataQualityFlag = AERReportDefs.AERTable10Enum.CTP
                                                ElseIf timeStamp >= .PCPStartDateTime AndAlso timeStamp <= .PCPEndDateTime Then
                                                    dataQualityFlag = AERReportDefs.AERTable10Enum.PCP
                                                End If
                                            End If
                                        End With

                                        ' An MDA inside the PCP window becomes PCP. When the flag
                                        ' is Nothing, the comparison yields Nothing, and the If
                                        ' below treats Nothing as False, so no change is made.
                                        Dim onPCP As Nullable(Of Boolean) = dataQualityFlag = AERReportDefs.AERTable10Enum.MDA AndAlso timeStamp >= detailDefinition.PCPStartDateTime
                                        If onPCP AndAlso timeStamp <= detailDefinition.PCPEndDateTime Then
                                            dataQualityFlag = AERReportDefs.AERTable10Enum.PCP
                                        End If
                                        'set the qualifiers.
                                        qualifier5 = ""

                                        'Report the outage's ERC Comment as the ERC's QualifierField5
                                        If outagePID <> 0 AndAlso aerData.OccurrenceData.ContainsKey(outagePID) AndAlso aerData.OccurrenceData(outagePID).ContainsKey(timeStamp) Then
                                            ' The outage occurrence's action text is the first
                                            ' candidate for qualifier 5.
                                            Dim outage As Common.CedarAxBridge.OccurrenceRecordWrapper = aerData.OccurrenceData(outagePID)(timeStamp)
                                            If Not outage Is Nothing Then
                                                qualifier5 = outage.ActionText
                                            End If
                                        End If

                                        'AER 3.2 says QualifierField5 is reserved for Occurences... do not report ERC/ERCD occurrences
                                        If ereportPID <> 0 AndAlso aerData.OccurrenceData.ContainsKey(ereportPID) AndAlso aerData.OccurrenceData(ereportPID).ContainsKey(timeStamp) Then
                                            ' A non-numeric exceedance action text replaces the
                                            ' outage text in qualifier 5; numeric action text is
                                            ' used for qualifier 7 further down.
                                            Dim ereport As Common.CedarAxBridge.OccurrenceRecordWrapper = aerData.OccurrenceData(ereportPID)(timeStamp)
                                            If Not ereport Is Nothing Then
                                                If Not IsNumeric(ereport.ActionText) Then   'occurrence data always saves action text as number.
                                                    qualifier5 = ereport.ActionText
                                                End If
                                            End If
                                        End If

                                        'Set the User portion of the Qualifier5 (replacing any from cedar occurrence record actiontext)
                                        If aerData.DataPointData.ContainsKey(editedPID) Then
                                            ' A non-empty user comment on the annotation point
                                            ' wins over both occurrence texts. The order is: user
                                            ' comment, then exceedance text, then outage text.
                                            Dim aerValue As AERDataImport.DataPointBasic_AERData = aerData.DataPointData(editedPID).GetValue(timeStamp)
                                            If Not aerValue Is Nothing AndAlso (aerValue.XValueAERFlagging And AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment) <> 0 Then
                                                Dim userComment As String = aerValue(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment)
                                                If Not String.IsNullOrEmpty(userComment) Then   'override cedar occurrence comment, if any.
                                                    qualifier5 = userComment
                                                End If
                                            End If
                                        End If

                                        ' Applies only to rolling-average readings flagged MDA,
                                        ' and only for one specific site ID from the wrapper. For
                                        ' those, qualifier 5 gets a fixed note and the flag is
                                        ' cleared; a Nothing result counts as False at the If.
                                        Dim onRA As Nullable(Of Boolean) = readingType = AERReportDefs.AERTable7Enum.RAV And dataQualityFlag = AERReportDefs.AERTable10Enum.MDA
                                        onRA = (If(mDI.SelectedDahs_SiteID = "MILNER", onRA, False))
                                        If onRA Then
                                            qualifier5 = "720 hr Avg includes substituted data"
                                            dataQualityFlag = Nothing
                                        Else
                                            ' Otherwise, a substituted sample with no qualifier
                                            ' text yet gets a description of the substitution
                                            ' method from its monitor code. DA_3 and DA_4 share
                                            ' one text, and other substituted codes leave it
                                            ' empty.
                                            If String.IsNullOrEmpty(qualifier5) And Common.General.MCFunctions.IsMonitorCodeSubstitutedData(dataMC.MC) Then
                                                Select Case dataMC.MC

                                                    Case Common.General.MCFunctions.MCEnum.DA_1_CED
                                                        qualifier5 = "Method 1 Substitution - Average of Hour Before/Hour After"

                                                    Case Common.General.MCFunctions.MCEnum.DA_2_CED
                                                        qualifier5 = "Method 2 Substitution - Average of 24 Hours Before/24 Hours After"

                                                    Case Common.General.MCFunctions.MCEnum.DA_3_CED, Common.General.MCFunctions.MCEnum.DA_4_CED
                                                        qualifier5 = "Method 4 Substitution - Department Authorized Substitution"

                                                End Select
                                            End If

                                        End If

                                        ' Reset for every interval so a number from an earlier
                                        ' interval is never carried forward.
                                        qualifier7 = Nothing
                                        'Report the ERC(R) occurrence number, if any, as Qualifier7
                                        If ereportPID <> 0 AndAlso aerData.OccurrenceData.ContainsKey(ereportPID) AndAlso aerData.OccurrenceData(ereportPID).ContainsKey(timeStamp) Then
                                            Dim ereport As Common.CedarAxBridge.OccurrenceRecordWrapper = aerData.OccurrenceData(ereportPID)(timeStamp)
                                            If Not ereport Is Nothing Then
                                                ' Only numeric exceedance action text becomes
                                                ' qualifier 7; the non-numeric case was already used
                                                ' for qualifier 5.
                                                If IsNumeric(ereport.ActionText) Then   'occurrence data always saves action text as number.
                                                    qualifier7 = CInt(ereport.ActionText)
                                                End If
                                            End If
                                        End If

                                        'Report the user attached CEDARSAMS occurrence number from the pt.
                                        If aerData.DataPointData.ContainsKey(editedPID) Then
                                            Dim aerValue As AERDataImport.DataPointBasic_AERData = aerData.DataPointData(editedPID).GetValue(timeStamp)
                                            ' A numeric call reference on the annotation point
                                            ' overrides the exceedance number; a non-numeric one
                                            ' is ignored.
                                            If Not aerValue Is Nothing AndAlso (aerValue.XValueAERFlagging And AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.ERCCallReference) <> 0 Then
                                                Dim cedarSamsOccurrence As String = aerValue(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.ERCCallReference)
                                                If IsNumeric(cedarSamsOccurrence) Then
                                                    qualifier7 = CInt(cedarSamsOccurrence)
                                                End If
                                            End If
                                        End If

                                        'Now add the record, and set the remaining values
                                        Try
                                            ' If adding or filling this record throws, the failure
                                            ' is reported, the report is marked incomplete, and
                                            ' the loop goes on to the next interval.
                                            With TryCast(report.AddNew(AERReportDefs.TransactionTypeEnum.RD, stationID, vmv, interval, readingType, duration, timeStamp), AERReportDefs.RDRecord)
                                                .SampleValue = summaryValue
                                                ' Decimal places for the sample come from the data
                                                ' PID's format string held by the wrapper.
                                                .SetSampleValueDecimalPlacesFromVB6FormatString(mDI.Param_Fmt(dataPID))
                                                .Interval = interval
                                                .SampleDuration = duration
                                                .Parameter = paramVal
                                                .Unit = unit
                                                .Method = method
                                                .AnalyzerCommentCode = analyzerCommCode
                                                .ReadingType = readingType
                                                .OperationalModeCode = operationalModeCode
                                                .DataQualityFlag = dataQualityFlag
                                                .Qualifier5 = qualifier5
                                                .Qualifier7 = qualifier7
                                            End With
                                        Catch ex As Exception
                                            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Critical, "AER-0021", ex.Message)
                                            complete = False
                                        End Try

                                    End If
                                Next
                            End If
                            ' Availability records use the availability-reporting interval and
                            ' settings. The value is looked up by the interval-reporting PID,
                            ' while the comment comes from the availability-reporting PID.
                            If detailDefinition.ReportsAvailability Then
                                interval = detailDefinition.Interval(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)
                                dataPID = detailDefinition.PID(AERConfigDefs.AERConfigItem.ReportingTypeEnum.IntervalReporting)
                                If aerData.IntervalOperationFlagging.ContainsKey(stationID) AndAlso aerData.IntervalOperationFlagging(stationID).ContainsKey(interval) Then
                                    intervalOperatingStatuses = aerData.IntervalOperationFlagging(stationID)(interval)
                                Else
                                    intervalOperatingStatuses = Nothing
                                End If
                                ' Needs both a status series for the availability interval and a
                                ' loaded availability value for the PID.
                                If Not intervalOperatingStatuses Is Nothing AndAlso aerData.Availability.ContainsKey(dataPID) Then
                                    vmv = detailDefinition.VMVCode(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)
                                    duration = detailDefinition.Duration(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)
                                    paramVal = detailDefinition.Parameter(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)
                                    unit = detailDefinition.UnitsOfMeasurement(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)
                                    method = detailDefinition.Method(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)
                                    readingType = detailDefinition.ReadingType(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)

                                    ' Each non-Off interval gets a record carrying the same single
                                    ' availability value for the PID, since Availability is not
                                    ' looked up by timestamp.
                                    For i As Integer = 0 To intervalOperatingStatuses.Count - 1
                                        Dim status As AERDataImport.AERData.IntervalOperationalStatus = intervalOperatingStatuses.GetValue(i)
                                        'Report only good data.
                                        If status.Duration <> AERDataImport.AERData.IntervalOperationDurationEnum.Off Then
                                            'Set the status information.  (We don't get the operational mode code.)
                                            operationalModeCode = AERReportDefs.AERTable8Enum.NOP
                                            Dim timeStamp As DateTime = intervalOperatingStatuses.TimestampForIndex(i)

                                            'set the sample value.
                                            Dim dataMC As Common.General.TermiteDecimalMC = aerData.Availability(dataPID)
                                            If dataMC.HasValue Then
                                                ' Math.Round on a Decimal rounds half to even, so
                                                ' 97.445 becomes 97.44 and 97.455 becomes 97.46.
                                                summaryValue = Math.Round(dataMC.Value, cDecimalPlacesForPctAvailability)
                                            Else
                                                summaryValue = Nothing
                                            End If

                                            'Set the analyzer code, qualifiers
                                            analyzerCommCode = Nothing
                                            ' Availability records carry no analyzer code, quality
                                            ' flag or qualifier 7; only qualifier 5 can be filled,
                                            ' from a user comment.
                                            qualifier7 = Nothing
                                            dataQualityFlag = Nothing
                                            qualifier7 = Nothing
                                            qualifier5 = ""
                                            'Report the Availability comment as qualifier5
                                            If aerData.DataPointData.ContainsKey(detailDefinition.PID(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)) Then
                                                ' The comment is read at this interval's timestamp
                                                ' from the availability-reporting PID's annotation
                                                ' point.
                                                Dim aerValue As AERDataImport.DataPointBasic_AERData = aerData.DataPointData(detailDefinition.PID(AERConfigDefs.AERConfigItem.ReportingTypeEnum.AvailabilityReporting)).GetValue(timeStamp)
                                                If Not aerValue Is Nothing AndAlso (aerValue.XValueAERFlagging And AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment) <> 0 Then
                                                    Dim userComment As String = aerValue(AERDataImport.DataPointBasic_AERData.AERXValueFieldsEnum.Comment)
                                                    If Not String.IsNullOrEmpty(userComment) Then   'override cedar occurrence comment, if any.
                                                        qualifier5 = userComment
                                                    End If
                                                End If
                                            End If
                                            'Now add the record, and set the remaining values
                                            Try
                                                ' Station, VMV, interval, reading type, duration and
                                                ' timestamp go into AddNew. A failure here is
                                                ' reported and marks the report incomplete without
                                                ' ending the build.
                                                With TryCast(report.AddNew(AERReportDefs.TransactionTypeEnum.RD, stationID, vmv, interval, readingType, duration, timeStamp), AERReportDefs.RDRecord)
                                                    .SampleValue = summaryValue
                                                    ' Fixed at the same precision used for rounding,
                                                    ' instead of coming from a PID format string.
                                                    .SampleValueDecimalPlaces = cDecimalPlacesForPctAvailability
                                                    .Parameter = paramVal
                                                    .Unit = unit
                                                    .Method = method
                                                    .AnalyzerCommentCode = analyzerCommCode
                                                    .OperationalModeCode = operationalModeCode
                                                    .DataQualityFlag = dataQualityFlag
                                                    .Qualifier5 = qualifier5
                                                    .Qualifier7 = qualifier7
                                                End With
                                            Catch ex As Exception
                                                Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Critical, "AER-0022", ex.Message)
                                                complete = False
                                            End Try

                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                ' An exception anywhere in the data pass outside the per-record Try ends the build
                ' with report set to Nothing.
                Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Critical, "AER-0023", ex.Message)
                report = Nothing
                Return False
            End Try

            Try
                ' The EOF trailer is added only after both passes finish; if it fails, the build
                ' ends with report set to Nothing.
                With report.AddNew(AERReportDefs.TransactionTypeEnum.EOF)
                End With
            Catch ex As Exception
                Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Critical, "AER-0024", ex.Message)
                report = Nothing
                Return False
            End Try

            'Done
            Return complete
        End If
    End Function

    ''' <summary>
    ''' Submits the file to the mainframe via ftp
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSubmit.Click
        ' Checks the local file, asks before overwriting a file of the same name on the server,
        ' then uploads; the cursor is restored on every exit.
        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        Dim fileName As String = ""

        'verify that the file exists.
        If IO.File.Exists(txtFileName.Text) = True Then
            ' Only the bare file name is compared with the server listing.
            fileName = Microsoft.VisualBasic.FileIO.FileSystem.GetName(txtFileName.Text)
        Else
            MsgBox(String.Format("File {0} not found.", txtFileName.Text), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, Application.ProductName)
            Me.Cursor = Windows.Forms.Cursors.Default
            Exit Sub
        End If

        'Verify that the file does not already exist on the site.
        Dim fileExists As Nullable(Of Boolean) = DoesFileExist_FTP(fileName, My.Settings.FTPSite, My.Settings.FTPUser, My.Settings.FTPPassword)
        ' A Nothing result (the check itself failed) goes on to upload without asking. True asks
        ' the user, and No cancels. Short-circuiting means the prompt appears only when the file
        ' was found.
        If Not fileExists Is Nothing AndAlso fileExists = True _
         AndAlso MsgBox(String.Format("File {0} already exists on the ftp site.", fileName) & vbCrLf & vbCrLf & "Continue?", MsgBoxStyle.YesNo, Application.ProductName) = MsgBoxResult.No Then
            Me.Cursor = Windows.Forms.Cursors.Default
            Exit Sub
        End If

        ' Details of any upload error are raised inside UploadFile; this message only tells the
        ' user it failed.
        If UploadFile(txtFileName.Text, My.Settings.FTPSite, My.Settings.FTPUser, My.Settings.FTPPassword) = False Then
            MsgBox("Error in submitting file to FTP site.")
        End If
        Me.Cursor = Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns True if the name is in the site's directory listing, False if it is not, and Nothing
    ''' if the listing could not be obtained or read.
    ''' </summary>
    Private Function DoesFileExist_FTP(ByVal filename As String, ByVal ftpSite As String, ByVal ftpUser As String, ByVal ftpPassword As String) As Nullable(Of Boolean)
        Dim fileFound As Nullable(Of Boolean) = False
        ' Both sides are upper-cased, so the comparison ignores case.
        Dim fileUC As String = filename.ToUpper

        Dim ftpReq As Net.FtpWebRequest = Nothing 'this is the whole connection
        Dim ftpResp As Net.FtpWebResponse = Nothing 'this is the response from the requested connection (dir list)
        Dim respStream As IO.Stream = Nothing 'this holds the response stream
        Dim respReader As IO.StreamReader = Nothing 'this reads the response stream
        Try
            ' WebRequest.Create returns an FtpWebRequest only for an ftp URI; for any other scheme
            ' TryCast gives Nothing and the result is Nothing.
            ftpReq = TryCast(Net.WebRequest.Create(ftpSite), Net.FtpWebRequest)
            If Not ftpReq Is Nothing Then
                ftpReq.Method = Net.WebRequestMethods.Ftp.ListDirectory
                ftpReq.Credentials = New Net.NetworkCredential(ftpUser, ftpPassword)
                ftpResp = TryCast(ftpReq.GetResponse, Net.FtpWebResponse)
                If Not ftpResp Is Nothing Then
                    'everything's cool, start reading the response for all files
                    respStream = ftpResp.GetResponseStream
                    respReader = New IO.StreamReader(respStream)

                    'loop through the files in the directory and try and find one named 'filename'
                    Do While respReader.EndOfStream = False AndAlso Not fileFound.Value
                        Dim currentFile As String = respReader.ReadLine
                        If currentFile.ToUpper = fileUC Then fileFound = True
                    Loop
                Else
                    fileFound = Nothing
                End If
            Else
                fileFound = Nothing
            End If
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Critical, "AER-0025", ex.Message)
            fileFound = Nothing
        Finally
            'clean up
            If Not respReader Is Nothing Then respReader.Close()
            ' Reader, stream and response are closed in the Finally block so the connection is
            ' released on success and on failure.
            If Not respStream Is Nothing Then respStream.Close()
            If Not ftpResp Is Nothing Then ftpResp.Close()
        End Try
        Return fileFound
    End Function

    ''' <summary>
    ''' Uploads to the site URL joined with a slash and the local file name. Returns False if the
    ''' local file is missing, the URL is not FTP, or any step throws.
    ''' </summary>
    Private Function UploadFile(ByVal filepathname As String, ByVal ftpSite As String, ByVal ftpUser As String, ByVal ftpPassword As String) As Boolean

        Dim recOK As Boolean = True

        '1. create the request
        Dim ftpReq As Net.FtpWebRequest = Nothing 'this is the whole connection
        Dim ftpResp As Net.FtpWebResponse = Nothing 'this is the response from the requested connection
        Dim reader As IO.StreamReader = Nothing
        Dim reqStream As IO.Stream = Nothing 'this holds the request stream
        Dim fileName As String = ""

        If IO.File.Exists(filepathname) = True Then
            fileName = Microsoft.VisualBasic.FileIO.FileSystem.GetName(filepathname)
        Else
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Critical, "AER-0026", String.Format("Can't upload file {0}.", filepathname))
            Return False
        End If

        'upload the file
        Try
            ftpReq = TryCast(Net.WebRequest.Create(ftpSite & "/" & fileName), Net.FtpWebRequest)
            If Not ftpReq Is Nothing Then
                ftpReq.Method = Net.WebRequestMethods.Ftp.UploadFile
                ftpReq.Credentials = New Net.NetworkCredential(ftpUser, ftpPassword)

                'Upload a File
                reader = New IO.StreamReader(filepathname)

                ' The whole file is read as text and re-encoded with UTF8Encoding; GetBytes never
                ' writes a byte order mark, so the uploaded bytes carry none even if the local
                ' file had one.
                Dim data() As Byte = New System.Text.UTF8Encoding().GetBytes(reader.ReadToEnd)
                reader.Close()

                ' The request stream must be closed before GetResponse so the transfer is finished
                ' before the server's reply is read.
                reqStream = ftpReq.GetRequestStream
                reqStream.Write(data, 0, data.Length)
                reqStream.Close()

                ' Getting the response completes the FTP command; an error reply throws and is
                ' reported by the Catch.
                ftpResp = TryCast(ftpReq.GetResponse, Net.FtpWebResponse)
            Else
                recOK = False
            End If
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Critical, "AER-0027", ex.Message)
            recOK = False
        Finally
            'clean up
            If Not reader Is Nothing Then reader.Close()
            If Not reqStream Is Nothing Then reqStream.Close()
            If Not ftpResp Is Nothing Then ftpResp.Close()
        End Try

        ' True unless the request was not an FtpWebRequest or an exception was caught during the
        ' upload.
        Return recOK
    End Function
#End Region

End Class
