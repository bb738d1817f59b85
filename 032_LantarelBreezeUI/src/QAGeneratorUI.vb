' Shows QA tests, QA certification events and test extension/exemption records in a grid, with a
' submit check box on each row, and then builds a QA certification XML file from the checked rows.
' SetUp stores the selected unit and fills the grid, and each row's Tag holds the record that the
' row shows. Start copies folders, connections and the checked records into an InputOptions
' object, then runs the generator on a BackgroundWorker. The generator's progress and the shared
' message events are passed through ReportProgress to the UI thread, which writes colored lines to
' the progress list. Completion, cancel and error all end in DoDoneStuff, which reports the
' outcome and restores the buttons.
Option Strict On
Option Explicit On

Imports System.IO

Imports Lantarel.Common.General
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.UI
Public Class QAGeneratorUI

    ''' <summary>
    ''' Raised from DoStartStuff on the UI thread, before the output file names are computed and
    ''' before any generation work starts.
    ''' </summary>
    Public Event GenerationStarting(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Raised as the first step of DoDoneStuff, for every outcome including cancel and failure.
    ''' </summary>
    Public Event GenerationCompleted(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' When True, Start hands the work to CreateXMLBackgroundWorker; the synchronous branch in
    ''' cmdStart_Click runs only if this field is initialized to False.
    ''' </summary>
    Public ReadOnly IsMultiThreaded As Boolean = True

    ''' <summary>
    ''' Set by SetUp and read in DoStartStuff; SetUp must run before Start because the With block
    ''' there dereferences this field.
    ''' </summary>
    Private mSelectedQFU As UserQFU

    Public Sub New()
        InitializeComponent()

        ' Runs after the field initializers, so the MCONST column keys and the shared no-data row
        ' already exist when the columns are built.
        InitializeQAGrid()
    End Sub

#Region "Qa grid initialization"

    ''' <summary>
    ''' Builds the header row and eight columns. Only the first column, the Boolean submit column,
    ''' is not read-only, so it is the only value a user can change. Ends by showing the no-data
    ''' text row, which PopulateXceedGridWithData later removes or restores.
    ''' </summary>
    Private Sub InitializeQAGrid()

        xgcQATests.Clear()
        xgcQATests.AllowCellNavigation = True
        xgcQATests.SelectionMode = SelectionMode.One
        xgcQATests.Trimming = StringTrimming.EllipsisCharacter
        xgcQATests.ScrollBars = Xceed.Grid.GridScrollBars.None

        Dim cmHeaderRow As New Xceed.Grid.ColumnManagerRow
        cmHeaderRow.AllowCellNavigation = True
        cmHeaderRow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Top
        cmHeaderRow.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
        xgcQATests.FixedHeaderRows.Add(cmHeaderRow)

        'Set up columns
        Dim col As Xceed.Grid.Column

        ' Add a check box column used to toggle whether QA data is added to the QA certification file.
        col = New Xceed.Grid.Column(MCONST_XGCFIELD_SUBMIT, GetType(Boolean))
        ' Left blank so the narrow check box column carries no header text.
        col.Title = ""
        col.ReadOnly = False
        col.Width = 10
        xgcQATests.Columns.Add(col)

        col = New Xceed.Grid.Column(MCONST_XGCFIELD_USP)
        col.Title = "Unit/Stack ID"
        col.ReadOnly = True
        col.Width = 90
        ' Unit/stack IDs are drawn in full rather than cut with an ellipsis, which overrides the
        ' grid-wide trimming set above.
        col.Trimming = StringTrimming.None
        col.ClipPartialLine = False
        xgcQATests.Columns.Add(col)

        col = New Xceed.Grid.Column(MCONST_XGCFIELD_MID)
        col.Title = "MID"
        col.ReadOnly = True
        col.Width = 45
        xgcQATests.Columns.Add(col)

        col = New Xceed.Grid.Column(MCONST_XGCFIELD_CID)
        col.Title = "CID"
        col.ReadOnly = True
        col.Width = 45
        xgcQATests.Columns.Add(col)

        col = New Xceed.Grid.Column(MCONST_XGCFIELD_TESTTYPE)
        col.Title = "Type"
        col.ReadOnly = True
        col.Width = 60
        xgcQATests.Columns.Add(col)

        col = New Xceed.Grid.Column(MCONST_XGCFIELD_TESTID)
        col.Title = "Test ID"
        col.ReadOnly = True
        col.Width = 100
        xgcQATests.Columns.Add(col)

        col = New Xceed.Grid.Column(MCONST_XGCFIELD_TESTRESULT)
        col.Title = "Test Result"
        col.ReadOnly = True
        col.Width = 60
        xgcQATests.Columns.Add(col)

        col = New Xceed.Grid.Column(MCONST_XGCFIELD_EXEMPTIONCODE)
        col.Title = "Exemption/Extension"
        col.ReadOnly = True
        col.Width = 60
        xgcQATests.Columns.Add(col)

        'No Tests:
        xgcQATests.HeaderRows.Add(MCONST_XGCROW_NOTESTS)

    End Sub

#End Region

    ''' <summary>
    ''' Replaces every existing data row. The optional event and exemption lists default to Nothing
    ''' and are then skipped. Example: three tests, Nothing and two exemptions give five checked
    ''' rows.
    ''' </summary>
    Public Sub SetUp(ByVal selectedQFU As UserQFU, ByVal qaTests As List(Of TestSummaryData), Optional ByVal qaEvents As List(Of QACertificationEventData) = Nothing, Optional exData As List(Of TestExtensionExemptionData) = Nothing)
        mSelectedQFU = selectedQFU
        xgcQATests.DataRows.Clear()

        'Populate QA Grid with data:
        PopulateXceedGridWithData(qaTests, qaEvents, exData)
    End Sub

#Region "Xceed QA data"

    ''' <summary>
    ''' Column keys used both to create the columns and to address cells. The Test ID column is
    ''' keyed "Test Number" while titled "Test ID", and cell lookups use the key, not the title.
    ''' </summary>
    Private MCONST_XGCFIELD_SUBMIT As String = "Submit"
    Private MCONST_XGCFIELD_USP As String = "USP"
    Private MCONST_XGCFIELD_MID As String = "MID"
    Private MCONST_XGCFIELD_CID As String = "CID"
    Private MCONST_XGCFIELD_TESTTYPE As String = "Type"
    Private MCONST_XGCFIELD_TESTID As String = "Test Number"
    Private MCONST_XGCFIELD_TESTRESULT As String = "Test Result"
    Private MCONST_XGCFIELD_EXEMPTIONCODE As String = "Exemption Code"

    ''' <summary>
    ''' A single TextRow instance is shared by grid setup and population, so removing and re-adding
    ''' it moves the same object instead of creating copies.
    ''' </summary>
    Private MCONST_XGCROW_NOTESTS As New Xceed.Grid.TextRow("No QA/Cert data")

    ''' <summary>
    ''' Each record becomes one data row whose Tag keeps the record. DoStartStuff reads the Tag, not
    ''' the cell text, so the cells serve only for display.
    ''' </summary>
    Private Sub PopulateXceedGridWithData(ByVal qaTests As List(Of TestSummaryData), ByVal qaEvents As List(Of QACertificationEventData), ByVal exData As List(Of TestExtensionExemptionData))
        'Remove "no data" line
        xgcQATests.HeaderRows.Remove(MCONST_XGCROW_NOTESTS)


        ' Add tests to grid
        ' Use row tags to connect rows with test data
        If qaTests IsNot Nothing Then
            For Each singleTest As TestSummaryData In qaTests
                Dim row As Xceed.Grid.DataRow = xgcQATests.DataRows.AddNew
                row.Tag = singleTest

                ' Every new row starts checked, so all loaded records are submitted unless the
                ' user clears them.
                row.Cells(MCONST_XGCFIELD_SUBMIT).Value = True

                row.Cells(MCONST_XGCFIELD_USP).Value = singleTest.USPID
                ' All three branches put MonitoringSystemID in the MID column and differ only in
                ' the CID cell. RATA and QGA copy ComponentID as it is, while every other type
                ' shows "---" for a null or empty component.
                Select Case singleTest.TestTypeCode
                    'These three tests are related to a monitoring system.
                    Case TestTypeCodeType.DAHS,
                         TestTypeCodeType.FF2LTST,
                         TestTypeCodeType.FFACCTT
                        row.Cells(MCONST_XGCFIELD_MID).Value = singleTest.MonitoringSystemID
                        If String.IsNullOrEmpty(singleTest.ComponentID) Then
                            row.Cells(MCONST_XGCFIELD_CID).Value = "---"
                        Else
                            row.Cells(MCONST_XGCFIELD_CID).Value = singleTest.ComponentID
                        End If

                    'These two tests have both a monitoring system and a component at that monitoring system.
                    Case TestTypeCodeType.RATA,
                         TestTypeCodeType.QGA
                        row.Cells(MCONST_XGCFIELD_MID).Value = singleTest.MonitoringSystemID
                        row.Cells(MCONST_XGCFIELD_CID).Value = singleTest.ComponentID

                    Case Else
                        row.Cells(MCONST_XGCFIELD_MID).Value = singleTest.MonitoringSystemID
                        If String.IsNullOrEmpty(singleTest.ComponentID) Then
                            row.Cells(MCONST_XGCFIELD_CID).Value = "---"
                        Else
                            row.Cells(MCONST_XGCFIELD_CID).Value = singleTest.ComponentID
                        End If
                End Select

                row.Cells(MCONST_XGCFIELD_TESTTYPE).Value = FirstEnumName(singleTest.TestTypeCode)
                row.Cells(MCONST_XGCFIELD_TESTID).Value = singleTest.TestNumber
                ' A NONE result is shown as a blank cell instead of its enum name.
                If singleTest.TestResultCode = TestSummaryTestResultCodeType.NONE Then
                    row.Cells(MCONST_XGCFIELD_TESTRESULT).Value = ""
                Else
                    row.Cells(MCONST_XGCFIELD_TESTRESULT).Value = FirstEnumName(singleTest.TestResultCode)
                End If
                row.Cells(MCONST_XGCFIELD_EXEMPTIONCODE).Value = ""

                ' Ends the edit begun by AddNew so the row is committed with the values set above.
                row.EndEdit()
            Next
        End If

        ' Event rows fill only the submit cell; their other columns stay empty and the row is
        ' identified only by its Tag.
        If qaEvents IsNot Nothing Then
            For Each singleEvent As QACertificationEventData In qaEvents
                Dim row As Xceed.Grid.DataRow = xgcQATests.DataRows.AddNew
                row.Tag = singleEvent
                row.Cells(MCONST_XGCFIELD_SUBMIT).Value = True
                row.EndEdit()
            Next
        End If

        ' Exemption rows are added the same way as event rows, with only the submit cell filled
        ' and the record kept in Tag.
        If exData IsNot Nothing Then
            For Each singleEx As TestExtensionExemptionData In exData
                Dim row As Xceed.Grid.DataRow = xgcQATests.DataRows.AddNew
                row.Tag = singleEx
                row.Cells(MCONST_XGCFIELD_SUBMIT).Value = True
                row.EndEdit()
            Next
        End If

        'Add the "no qa data" line back in, if no tests
        If xgcQATests.DataRows.Count = 0 Then
            ' Example: when all three lists are Nothing or empty, no data rows exist, so the
            ' no-data row reappears.
            xgcQATests.HeaderRows.Add(MCONST_XGCROW_NOTESTS)
        End If

    End Sub

#End Region

    Private Sub cmdSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSelectAll.Click
        'Sets all QA record chekboxes to "submit", = True
        For Each dr As Xceed.Grid.DataRow In xgcQATests.DataRows
            dr.Cells(MCONST_XGCFIELD_SUBMIT).Value = True
        Next
    End Sub

#Region "Generate: start, updates, cancel, finish up"

    ''' <summary>
    ''' DoStartStuff runs first on the UI thread because it reads controls and grid cells; the
    ''' worker receives only the finished InputOptions.
    ''' </summary>
    Private Sub cmdStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStart.Click
        Dim State As InputOptions = Nothing
        State = DoStartStuff()

        If IsMultiThreaded Then
            If CreateXMLBackgroundWorker.IsBusy Then
                MsgBox("Please wait.  Another QA file is being generated.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            Else
                CreateXMLBackgroundWorker.RunWorkerAsync(State)
            End If
        Else
            Dim result As QACertGenerator.QACertGenerationResult = GenerateQAFile(State)
            DoDoneStuff(result)
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        ' Checking CancellationPending keeps repeated clicks from calling CancelAsync again. The
        ' request takes effect only when ProgressEventHandler sees the flag and sets e.Cancel for
        ' the generator.
        If CreateXMLBackgroundWorker.IsBusy And Not CreateXMLBackgroundWorker.CancellationPending Then
            CreateXMLBackgroundWorker.CancelAsync()
        End If
    End Sub

    Private Sub CreateXMLBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles CreateXMLBackgroundWorker.DoWork
        ' Runs on the worker thread. The result enum reaches RunWorkerCompleted through e.Result.
        e.Result = GenerateQAFile(DirectCast(e.Argument, InputOptions))
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. A percentage of -1 marks a message passed on by
    ''' BreezeMessageEventHandler, so the bar is updated only for non-negative values.
    ''' </summary>
    Private Sub CreateXMLBackgroundWorker_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles CreateXMLBackgroundWorker.ProgressChanged
        If e.ProgressPercentage >= 0 Then
            ProgressBar1.Value = e.ProgressPercentage
        End If

        If e.UserState IsNot Nothing Then
            'Were we passed a message argument?
            If TypeOf e.UserState Is MessageEventArgs Then
                'It's a message!

                Dim messageContent As MessageEventArgs = DirectCast(e.UserState, MessageEventArgs)

                ' Colors start as the list's own colors, and AddMsgLine recolors text only when a
                ' color differs. Example: an error message that is FullyHandled gets red text on
                ' yellow and also pops a message box.
                Dim msgColor As Color = ProgressAndErrorsList.ForeColor
                Dim msgBackColor As Color = ProgressAndErrorsList.BackColor
                If messageContent.IsError Then
                    msgColor = Color.Red
                End If
                If messageContent.DisplayToUser = UserDisplayLevel.FullyHandled Then
                    msgBackColor = Color.Yellow
                End If

                AddMsgLine("    " + messageContent.BasicText, msgColor, msgBackColor)

                If messageContent.DisplayToUser = UserDisplayLevel.FullyHandled Then
                    MsgBox(messageContent.BasicText,
                           MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                End If

                messageContent = Nothing
            Else
                'Nope, otherwise, just add a line to the process window:
                Try
                    ' Any other UserState, such as the generator's description string, is shown
                    ' unindented in the default color when the percentage is non-negative, and
                    ' indented in red when it is negative.
                    Dim msg As String = e.UserState.ToString()
                    If e.ProgressPercentage >= 0 Then
                        AddMsgLine(msg)
                    Else
                        AddMsgLine("    " + msg, Color.Red)
                    End If

                Catch ex As Exception
                    'Don't do anything if error
                End Try
            End If
        End If
    End Sub

    Private Sub CreateXMLBackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles CreateXMLBackgroundWorker.RunWorkerCompleted
        ' Starts as FailedWithUnhandledException, which is the outcome kept when the worker ended
        ' with an error.
        Dim result As QACertGenerator.QACertGenerationResult = QACertGenerator.QACertGenerationResult.FailedWithUnhandledException

        If e.Error IsNot Nothing Then
            AddMsgLine(String.Format("Aborted with error.  {0} [BUI-0028]", e.Error.Message), Color.Red)
        ElseIf e.Cancelled Then
            AddMsgLine("(cancelled)", Color.Red)
            result = QACertGenerator.QACertGenerationResult.Cancelled
        Else
            ' CType unboxes the enum that DoWork stored in e.Result.
            result = CType(e.Result, QACertGenerator.QACertGenerationResult)
        End If

        ' Error, cancel and normal completion all reach DoDoneStuff, so the cursor and buttons are
        ' restored in every case.
        DoDoneStuff(result)

    End Sub

    ''' <summary>
    ''' Disables Start and shows Cancel and the progress bar before the run. It then copies the
    ''' selected unit's settings and the checked grid rows into a new InputOptions.
    ''' </summary>
    Private Function DoStartStuff() As InputOptions
        Me.UseWaitCursor = True
        RaiseEvent GenerationStarting(Me, New EventArgs)
        cmdCancel.Enabled = True
        cmdCancel.Visible = True
        cmdStart.Enabled = False
        ProgressBar1.Visible = True
        ProgressAndErrorsList.ResetText()

        'Set the auto-generated file name:
        Dim generationStartTime As DateTime = DateTime.Now
        Dim State As New InputOptions
        With mSelectedQFU
            ' Both names use one generationStartTime, and they are shown in the text boxes as well
            ' as copied into State. The open-file buttons therefore point at the files of the
            ' latest run.
            txtQAFile.Text = QACertGenerator.GetNewXMLFilename(.FirstDateInQuarter, .CandidatesFolder, .ORIS, .UnitID, generationStartTime)
            txtLogFile.Text = QACertGenerator.GetNewLogFilename(.LogsFolder, generationStartTime)

            State.FirstDateInQuarter = .FirstDateInQuarter
            State.BreezeUnitFolder = .UnitFolder
            State.BreezeOfficialDataFolder = .OfficialDataFolder
            State.BreezeWorkingFolder = .WorkFolder
            State.BreezeCandidateEDRsFolder = .CandidatesFolder
            State.CedarConfigDB = .ConfigDB
            State.CedarDataDB = .DataDB
            State.CedarUserDB = .UserDB
            State.SQLSiteID = .SQLSiteID
            State.SQLConfigConnection = .SQLConfigConnection
            State.SQLDataConnection = .SQLDataConnection
            State.SQLShortTermDataConnection = .SQLShortTermDataConnection
            State.StopForErrors = chkStopForErrors.Checked
            State.EmissionsFile = txtQAFile.Text
            State.LogFile = txtLogFile.Text
            ' TryCast yields Nothing instead of throwing when the stored value is not this list
            ' type.
            State.LKAnalyzerUsagePeriods = TryCast(.LKAnalyzerUsagePeriods, List(Of Lantarel.Breeze.General.ILKAnalyzerUsagePeriod))
            State.DataImportOverridePeriods = TryCast(.DataImportOverridePeriods, List(Of Lantarel.Breeze.General.IDataImportOverridePeriod))
            ' Called just before MonPlanFileToUse is copied; moving the copy above this call would
            ' read the value as it stood before the call.
            mSelectedQFU.FindMonPlanFileToUse()
            State.MonPlanFileToLoad = .MonPlanFileToUse
            State.ORIS = .ORIS
            State.UnitID = .UnitID
            State.RoundOpTimesToQuarterHour = False
            State.SubmissionComment = Nothing


        End With

        ' Only rows whose submit cell is True are copied, sorted into the three lists by the
        ' runtime type of the row's Tag. Example: five rows with two unchecked yield three
        ' records.
        State.QAData = New Lantarel.Breeze.XmlQACert.QualityAssuranceAndCert
        For Each dr As Xceed.Grid.DataRow In xgcQATests.DataRows
            If CBool(dr.Cells(MCONST_XGCFIELD_SUBMIT).Value) Then
                If TypeOf (dr.Tag) Is TestSummaryData Then
                    State.QAData.TestSummaryData.Add(DirectCast(dr.Tag, TestSummaryData))
                End If
                If TypeOf (dr.Tag) Is QACertificationEventData Then
                    State.QAData.QACertificationEventData.Add(DirectCast(dr.Tag, QACertificationEventData))
                End If
                If TypeOf (dr.Tag) Is TestExtensionExemptionData Then
                    State.QAData.TestExtensionExemptionData.Add(DirectCast(dr.Tag, TestExtensionExemptionData))
                End If
            End If
        Next

        Return State

    End Function

    ''' <summary>
    ''' Runs on the UI thread in both modes. Failure writes a red line and shows a box, and cancel
    ''' only writes a red line. Both success results show a box, with a warning icon when errors
    ''' occurred.
    ''' </summary>
    Private Sub DoDoneStuff(ByVal result As QACertGenerator.QACertGenerationResult)
        RaiseEvent GenerationCompleted(Me, New EventArgs)
        Me.UseWaitCursor = False

        Select Case result
            Case QACertGenerator.QACertGenerationResult.FailedWithUnhandledException,
                 QACertGenerator.QACertGenerationResult.Failed
                AddMsgLine("Failed.", Color.Red)
                MsgBox("Unable to generate QA/Cert file. See errors. The log file may contain additional information about errors.",
                MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            Case QACertGenerator.QACertGenerationResult.Cancelled
                AddMsgLine("Cancelled.", Color.Red)
            Case QACertGenerator.QACertGenerationResult.SuccessWithErrors
                MsgBox("Generated QA/Cert file, but see errors. The log file may contain additional information about errors.",
                MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            Case QACertGenerator.QACertGenerationResult.SuccessNoErrors
                MsgBox("Successfully generated QA/Cert file.",
                MsgBoxStyle.Information, My.Application.Info.ProductName)
        End Select

        cmdCancel.Enabled = False
        cmdCancel.Visible = False
        cmdStart.Enabled = True
        ProgressBar1.Visible = False
    End Sub

    ''' <summary>
    ''' In threaded mode this runs on the worker thread, so the handlers it attaches fire there and
    ''' pass data on only through ReportProgress.
    ''' </summary>
    Private Function GenerateQAFile(ByVal inputs As InputOptions) As QACertGenerator.QACertGenerationResult
        Dim generator As New QACertGenerator
        Try
            ' LantarelMessage is a shared event, so every message raised anywhere while this runs
            ' is forwarded. The Finally removes it; otherwise handlers pile up across runs and
            ' each message appears once per earlier run.
            AddHandler Lantarel.Common.General.MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler
            AddHandler generator.ReportProgress, AddressOf ProgressEventHandler
            generator.SuppressSimilarMessages = True
            generator.InputOptions = inputs

            ' A Return inside Try still runs Finally, so both handlers are detached after a
            ' successful run as well.
            Return generator.GenerateQAFile

        Catch ex As Exception
            ' Raised while the shared handler is still attached, so this Fatal message is
            ' forwarded to the progress list before Finally detaches the handler.
            Lantarel.Common.General.MessageRaising.RaiseMessage(SeverityLevel.Fatal, UserDisplayLevel.FullyHandled,
                                                                 "BUI-0029", "FAILED.  " + ex.Message)
            Return QACertGenerator.QACertGenerationResult.FailedWithUnhandledException

        Finally
            RemoveHandler generator.ReportProgress, AddressOf ProgressEventHandler
            RemoveHandler Lantarel.Common.General.MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler
        End Try
    End Function

    ''' <summary>
    ''' Example: a message that is neither Error nor Fatal and has NoDisplay is dropped, while the
    ''' same message with any other display level is passed on.
    ''' </summary>
    Private Sub BreezeMessageEventHandler(ByVal sender As Object, ByVal e As MessageEventArgs)
        'Only display fatal, error, and user notice messages in the progress window:
        If e.Severity = SeverityLevel.Error OrElse
           e.Severity = SeverityLevel.Fatal OrElse
           e.DisplayToUser <> UserDisplayLevel.NoDisplay Then
            ' The -1 percentage tells ProgressChanged to leave the bar alone and to treat
            ' UserState as a message.
            CreateXMLBackgroundWorker.ReportProgress(-1, e)
        End If
    End Sub
    ''' <summary>
    ''' Forwards the percentage and description, then sets e.Cancel when the user asked to stop.
    ''' Cancellation therefore depends on the generator raising progress events.
    ''' </summary>
    Private Sub ProgressEventHandler(ByVal sender As Object, ByVal e As QACertGenerator.ProgressEventArgs)
        CreateXMLBackgroundWorker.ReportProgress(e.PercentDone, e.Description)
        If CreateXMLBackgroundWorker.CancellationPending Then
            e.Cancel = True
        End If
    End Sub

#End Region

#Region "Update progress and errors list"
    Private Sub AddMsgLine(ByVal text As String)
        AddMsgLine(text, ProgressAndErrorsList.ForeColor, ProgressAndErrorsList.BackColor)
    End Sub

    Private Sub AddMsgLine(ByVal text As String, ByVal textColor As Color)
        AddMsgLine(text, textColor, ProgressAndErrorsList.BackColor)
    End Sub

    ''' <summary>
    ''' Removes CR-LF pairs and tabs so each call adds one line, then colors only the text just
    ''' appended. Example: appending "    Failed." (11 characters) to a list of length 100 gives
    ''' TextLength 111, so the selection starts at 100 with length 11.
    ''' </summary>
    Private Sub AddMsgLine(ByVal text As String, ByVal textColor As Color, ByVal backColor As Color)
        Dim strippedText As String = text.Replace(ControlChars.CrLf, "").Replace(ControlChars.Tab, "")

        ProgressAndErrorsList.AppendText(strippedText)
        If textColor <> ProgressAndErrorsList.ForeColor OrElse backColor <> ProgressAndErrorsList.BackColor Then
            'Change the color of the text that we just added.
            'Highlight the text that we just "appended", which is the last text.Length # of characters...
            ProgressAndErrorsList.SelectionStart = ProgressAndErrorsList.TextLength - strippedText.Length
            ProgressAndErrorsList.SelectionLength = strippedText.Length
            'Set its color
            If textColor <> ProgressAndErrorsList.ForeColor Then
                ProgressAndErrorsList.SelectionColor = textColor
            End If
            If backColor <> ProgressAndErrorsList.BackColor Then
                ProgressAndErrorsList.SelectionBackColor = backColor
            End If
        End If
        ' The line break is appended after coloring, so it is not part of the colored selection.
        ProgressAndErrorsList.AppendText(ControlChars.CrLf)
        ProgressAndErrorsList.ScrollToCaret()
    End Sub

    Private Sub cmdClearMsgs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClearMsgs.Click
        ProgressAndErrorsList.Clear()
    End Sub

#End Region

#Region "Open file buttons"

    Private Sub cmdOpenQAFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOpenQAFile.Click
        ShellOpenFile(txtQAFile.Text)
    End Sub

    Private Sub cmdOpenLogFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOpenLogFile.Click
        ShellOpenFile(txtLogFile.Text)
    End Sub

    ''' <summary>
    ''' Checks that the file exists before opening it, so a missing or not-yet-generated file gives
    ''' a message instead of an open attempt. The control's window handle is passed to the opener.
    ''' </summary>
    Private Sub ShellOpenFile(ByVal filename As String)
        If IO.File.Exists(filename) Then
            UtilityMethods.OpenFileWithApp(filename, Me.Handle.ToInt32)
        Else
            MsgBox("File does not exist.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End If
    End Sub

#End Region

    Private Sub QAGeneratorUI_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' Keeps the message list filling Panel2 minus its side margins. Example: a 500-pixel panel
        ' with margins of 3 and 3 gives a 494-pixel list.
        ProgressAndErrorsList.Width = Panel2.Width - (ProgressAndErrorsList.Margin.Left + ProgressAndErrorsList.Margin.Right)
        ProgressAndErrorsList.Height = Panel2.Height - (ProgressAndErrorsList.Top - ProgressAndErrorsList.Margin.Bottom)
    End Sub
End Class

End Namespace
