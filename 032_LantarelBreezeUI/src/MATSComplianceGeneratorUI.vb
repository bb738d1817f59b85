' Runs MATS compliance file generation for one selected unit and shows its progress and messages
' in a rich text list. Setup stores the unit, and Start turns it into an InputOptions bundle. The
' generator then runs either on CreateFileBackgroundWorker or directly on the UI thread. Generator
' progress and raised messages are funnelled through the worker's ReportProgress. They come back
' in CreateFileBackgroundWorker_ProgressChanged, which colours and appends them. The final result
' sets the completion message and restores the buttons.
#Region " IMPORTS "
Imports Lantarel.Common.FileFormats
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.EmissionsMain
Imports System.ComponentModel
Imports System.IO
Imports Lantarel.Breeze.MATSComplianceMain
#End Region '" IMPORTS "

Namespace Lantarel.Breeze.UI
Public Class MATSComplianceGeneratorUI

#Region " CLASS VARIABLES/CONSTANTS/ENUMS "

    ''' <summary>
    ''' When False, buttonStart_Click calls GenerateComplianceFile synchronously on the UI thread
    ''' instead of starting the worker.
    ''' </summary>
    Public ReadOnly IsMultiThreaded As Boolean = True

#End Region '" CLASS VARIABLES/CONSTANTS/ENUMS "

#Region " CONSTRUCTORS "

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#End Region '" CONSTRUCTORS "

#Region " INITIALIZERS & TERMINATIONS "

    ''' <summary>
    ''' Holds the unit passed to Setup; Setup must run before Start is clicked, since
    ''' buttonStart_Click and GetInputOptions read it without a Nothing check.
    ''' </summary>
    Dim mSelectedQFU As UserQFU
    Public Sub Setup(ByVal selectedQFU As UserQFU)
        mSelectedQFU = selectedQFU
    End Sub

#End Region '" INITIALIZERS & TERMINATIONS "

#Region " EVENTS RAISED "

    ''' <summary>
    ''' Raised from SetStartGenerationStates before the buttons change, so a host can react as a run
    ''' begins.
    ''' </summary>
    Public Event GenerationStarting(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised at the top of SetGenerationCompleteStates, before the result message box and before
    ''' the buttons are restored.
    ''' </summary>
    Public Event GenerationCompleted(ByVal sender As Object, ByVal e As EventArgs)

#End Region '" EVENTS RAISED "

#Region " CONTROL EVENT HANDLERS "

    Private Sub buttonStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonStart.Click

        SetStartGenerationStates()

        'create file name to write to
        Dim dtNow As DateTime = DateTime.Now
        ' Both names are built from the same dtNow, so the output file and the log of one run
        ' carry the same moment. The text boxes are filled before GetInputOptions because it reads
        ' EmissionsFile and LogFile back from them.
        txtEmissionsFile.Text = MATSComplianceGenerator.GetNewPDFFileName(mSelectedQFU.FirstDateInQuarter, mSelectedQFU.CandidatesFolder, mSelectedQFU.ORIS, mSelectedQFU.UnitID, dtNow)
        txtLogFile.Text = MATSComplianceGenerator.GetNewLogFileName(mSelectedQFU.LogsFolder, dtNow)

        Dim options As InputOptions = GetInputOptions()

        If IsMultiThreaded Then

            If CreateFileBackgroundWorker.IsBusy Then
                MsgBox("Please wait.  Another compliance file is being generated.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                Return
            End If

            'get things started
            CreateFileBackgroundWorker.RunWorkerAsync(options)

        Else
            Dim result As MATSComplianceGenerator.MATSComplianceGenerationResult = GenerateComplianceFile(options)
            SetGenerationCompleteStates(result)
        End If

    End Sub

    Private Sub buttonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        ' Requests cancellation only once per run; the worker stops cooperatively, so the run ends
        ' later in RunWorkerCompleted.
        If CreateFileBackgroundWorker.IsBusy And (Not CreateFileBackgroundWorker.CancellationPending) Then
            CreateFileBackgroundWorker.CancelAsync()
        End If

    End Sub

    Private Sub SetStartGenerationStates()
        Me.UseWaitCursor = True
        RaiseEvent GenerationStarting(Me, New EventArgs)
        buttonCancel.Enabled = True
        buttonCancel.Visible = True
        buttonStart.Enabled = False
        ProgressBar1.Visible = True
        ' Clears the list so each run starts with only its own messages.
        ProgressAndErrorsList.ResetText()
    End Sub

    ''' <summary>
    ''' Copies the selected unit's folders, databases and connections into a fresh InputOptions. The
    ''' form's Stop for errors check box and the two file names are added to it. The result is what
    ''' the generator receives, in DoWork or directly.
    ''' </summary>
    Private Function GetInputOptions() As InputOptions
        Dim options As New InputOptions
        With options
            .FirstDateInQuarter = mSelectedQFU.FirstDateInQuarter
            .BreezeUnitFolder = mSelectedQFU.UnitFolder
            .BreezeOfficialDataFolder = mSelectedQFU.OfficialDataFolder
            .BreezeWorkingFolder = mSelectedQFU.WorkFolder
            .BreezeCandidateEDRsFolder = mSelectedQFU.CandidatesFolder
            .CedarConfigDB = mSelectedQFU.ConfigDB
            .CedarDataDB = mSelectedQFU.DataDB
            .CedarUserDB = mSelectedQFU.UserDB
            .SQLSiteID = mSelectedQFU.SQLSiteID
            .SQLConfigConnection = mSelectedQFU.SQLConfigConnection
            .SQLDataConnection = mSelectedQFU.SQLDataConnection
            .SQLShortTermDataConnection = mSelectedQFU.SQLShortTermDataConnection
            .StopForErrors = chkStopForErrors.Checked
            .EmissionsFile = txtEmissionsFile.Text
            .LogFile = txtLogFile.Text


            '-Get the mon plan file to use
            mSelectedQFU.FindMonPlanFileToUse()
            ' FindMonPlanFileToUse is called just before this read so MonPlanFileToUse reflects
            ' the current choice rather than a stale one.
            .MonPlanFileToLoad = mSelectedQFU.MonPlanFileToUse
            .ORIS = mSelectedQFU.ORIS
            .UnitID = mSelectedQFU.UnitID

            ' Each configured period goes through Clone2 and is gathered into a new list typed by
            ' its interface; the same is done below for import override periods.
            Dim lkPeriods As New List(Of ILKAnalyzerUsagePeriod)
            For Each period As BreezeConfigFacilityUnitLKAnalyzerUsagePeriod In mSelectedQFU.LKAnalyzerUsagePeriods
                lkPeriods.Add(period.Clone2())
            Next
            .LKAnalyzerUsagePeriods = lkPeriods

            Dim overridePeriods As New List(Of IDataImportOverridePeriod)
            For Each period As BreezeConfigFacilityUnitDataImportOverridePeriod In mSelectedQFU.DataImportOverridePeriods
                overridePeriods.Add(period.Clone2)
            Next
            .DataImportOverridePeriods = overridePeriods
        End With

        Return options
    End Function

    Private Sub CreateFileBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles CreateFileBackgroundWorker.DoWork
        Dim options As InputOptions = TryCast(e.Argument, InputOptions)
        ' The enum result is stored in e.Result so RunWorkerCompleted can read it back on the UI
        ' thread.
        e.Result = GenerateComplianceFile(options)
    End Sub

    Private Function GenerateComplianceFile(ByVal options As InputOptions) As MATSComplianceGenerator.MATSComplianceGenerationResult

        Dim generator As New MATSComplianceGenerator

        ' Both handlers are attached only for this run and removed in Finally even when generation
        ' throws. Messages from later runs or other code therefore do not reach this control after
        ' it finishes.
        Try
            'hook into events
            AddHandler MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler
            AddHandler generator.ReportProgress, AddressOf ProgressEventHandler
            generator.SuppressSimilarMessages = True
            generator.InputOptions = options

            'Do the work of generating the MATS compliance file
            Return generator.GenerateMATSComplianceFile()

        Catch ex As Exception
            ' Raised while the message handler is still attached, so this text flows through
            ' BreezeMessageEventHandler and ProgressChanged. There it is shown highlighted with a
            ' message box before Finally detaches the handler.
            MessageRaising.RaiseMessage(SeverityLevel.CriticalProcessingError, UserDisplayLevel.BreezeRaiseUserMessageWithMsgBox, "BUI-0064", "FAILED.  " & ex.Message)
            Return MATSComplianceGenerator.MATSComplianceGenerationResult.FailedWithUnhandledException

        Finally
            'clean-up
            RemoveHandler generator.ReportProgress, AddressOf ProgressEventHandler
            RemoveHandler MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler
        End Try

    End Function

    Private Sub CreateFileBackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles CreateFileBackgroundWorker.ProgressChanged
        '-set the progress bar with the percent done
        If e.ProgressPercentage > 0 Then
            ' Raised messages arrive with percentage -1 and leave the bar unchanged; a report of 0
            ' also leaves it where it was.
            ProgressBar1.Value = e.ProgressPercentage
        End If

        '-display any message
        Dim msg As MessageEventArgs = TryCast(e.UserState, MessageEventArgs)
        ' A MessageEventArgs here comes from BreezeMessageEventHandler. Errors are red and other
        ' messages dark blue, each indented four spaces. Highlighted and message-box levels also
        ' get a yellow background.
        If msg IsNot Nothing Then
            Dim textColor As Color = ProgressAndErrorsList.ForeColor
            Dim lineBackColor As Color = ProgressAndErrorsList.BackColor
            If msg.IsError Then
                textColor = Color.Red
            Else
                textColor = Color.DarkBlue
            End If

            If msg.DisplayToUser = UserDisplayLevel.BreezeRaiseUserMessageHighlighted Then
                lineBackColor = Color.Yellow
                AddMsgLine("    " & msg.BasicText, textColor, lineBackColor)
            ElseIf msg.DisplayToUser = UserDisplayLevel.BreezeRaiseUserMessageWithMsgBox Then
                lineBackColor = Color.Yellow
                AddMsgLine("    " & msg.BasicText, textColor, lineBackColor)
                ' The message box appears in addition to the highlighted line, so the text stays
                ' in the list after the box is closed.
                MsgBox(msg.BasicText, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            Else
                AddMsgLine("    " & msg.BasicText, textColor, lineBackColor)
            End If

        Else
            ' Plain progress descriptions arrive here as strings. Non-negative percentages print
            ' in default colours, and negative ones are indented in red. An exception, such as
            ' from a Nothing UserState, is swallowed so one bad report does not stop the display.
            Try
                If e.ProgressPercentage >= 0 Then
                    AddMsgLine(e.UserState.ToString())
                Else
                    AddMsgLine("    " & e.UserState.ToString(), Color.Red)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub CreateFileBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles CreateFileBackgroundWorker.RunWorkerCompleted
        ' Starts as a failure so an error from the worker keeps that value. Error and Cancelled
        ' are checked before e.Result, because reading Result after an error or cancellation
        ' throws.
        Dim result As MATSComplianceGenerator.MATSComplianceGenerationResult = MATSComplianceGenerator.MATSComplianceGenerationResult.FailedWithUnhandledException
        If e.Error IsNot Nothing Then
            AddMsgLine(String.Format("Aborted with error. {0} [BUI-0061]", e.Error.Message), Color.Red)
        ElseIf e.Cancelled Then
            AddMsgLine("(cancelled)", Color.Red)
            result = MATSComplianceGenerator.MATSComplianceGenerationResult.Cancelled
        Else
            result = e.Result
        End If
        SetGenerationCompleteStates(result)
    End Sub

    Private Sub SetGenerationCompleteStates(ByVal result As MATSComplianceGenerator.MATSComplianceGenerationResult)
        RaiseEvent GenerationCompleted(Me, New EventArgs)
        Me.UseWaitCursor = False
        ' SuccessWithErrors shows the same box as a clean success; its errors are already listed
        ' in red above. Cancelled and failed runs add a red closing line instead.
        Select Case result
            Case MATSComplianceGenerator.MATSComplianceGenerationResult.SuccessNoErrors
                MsgBox("Successfully generated compliance file.", MsgBoxStyle.Information, My.Application.Info.ProductName)

            Case MATSComplianceGenerator.MATSComplianceGenerationResult.Cancelled
                AddMsgLine("Cancelled.", Color.Red)

            Case MATSComplianceGenerator.MATSComplianceGenerationResult.FailedWithUnhandledException, MATSComplianceGenerator.MATSComplianceGenerationResult.Failed
                AddMsgLine("Failed.", Color.Red)
                MsgBox("Unable to generate compliance file.  See errors.  The log file may contain additional information about errors.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)

            Case MATSComplianceGenerator.MATSComplianceGenerationResult.SuccessWithErrors
                MsgBox("Successfully generated compliance file.", MsgBoxStyle.Information, My.Application.Info.ProductName)

        End Select
        buttonCancel.Enabled = False
        buttonCancel.Visible = False
        buttonStart.Enabled = True
        ProgressBar1.Visible = False
    End Sub

    Private Sub buttonClearMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonClearMsgs.Click
        ProgressAndErrorsList.Clear()
    End Sub

    Private Sub buttonOpenEmissionsFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonOpenEmissionsFile.Click
        ShellOpenFile(txtEmissionsFile.Text)
    End Sub

    Private Sub buttonOpenLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOpenLogFile.Click
        ShellOpenFile(txtLogFile.Text)
    End Sub

    Private Sub ShellOpenFile(ByVal filename As String)
        If File.Exists(filename) Then
            ' The form's window handle is passed as an Int32 along with the path; the file's
            ' existence is checked first so a missing file gives a message box.
            UtilityMethods.OpenFileWithApp(filename, Me.Handle.ToInt32)
        Else
            MsgBox("File does not exist.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End If
    End Sub

    Private Sub MATSComplianceGeneratorUI_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        '-size the list box to fill the control
        ProgressAndErrorsList.Width = Me.Width - (ProgressAndErrorsList.Margin.Left + ProgressAndErrorsList.Margin.Right)
        ProgressAndErrorsList.Height = (Me.Height - ProgressAndErrorsList.Top) - (ProgressAndErrorsList.Margin.Bottom)
    End Sub

#End Region '" CONTROL EVENT HANDLERS "

#Region " BREEZE MESSAGES HANDLERS "

    Private Sub BreezeMessageEventHandler(ByVal sender As Object, ByVal e As MessageEventArgs)
        ' Forwards warnings, critical errors and any message not marked log-only. The -1
        ' percentage marks it for ProgressChanged, which then shows it as a message rather than a
        ' progress line.
        If e.Severity = SeverityLevel.Warning OrElse e.Severity = SeverityLevel.CriticalProcessingError OrElse e.DisplayToUser <> UserDisplayLevel.RecordInLogOnly Then
            ' Going through ReportProgress hands the message to the UI thread when generation runs
            ' on the worker.
            CreateFileBackgroundWorker.ReportProgress(-1, e)
        End If
    End Sub

    ''' <summary>
    ''' Shorthand for a line in the list's own colours, which skips the selection step in the full
    ''' overload.
    ''' </summary>
    Private Sub AddMsgLine(ByVal lineText As String)
        AddMsgLine(lineText, ProgressAndErrorsList.ForeColor, ProgressAndErrorsList.BackColor)
    End Sub

    Private Sub AddMsgLine(ByVal lineText As String, ByVal textColor As Color)
        AddMsgLine(lineText, textColor, ProgressAndErrorsList.BackColor)
    End Sub

    ''' <summary>
    ''' Appends one line and recolours just that text when a colour differs from the list default.
    ''' For example, appending a 10-character line that brings the length to 50 selects positions 40
    ''' to 49. The line break is then added, and the list scrolls to keep the newest line in view.
    ''' </summary>
    Private Sub AddMsgLine(ByVal lineText As String, ByVal textColor As Color, ByVal lineBackColor As Color)

        '-add the text
        ProgressAndErrorsList.AppendText(lineText)

        '-if specifying text/background colors that differ from the current
        'default, make that text
        If textColor <> ProgressAndErrorsList.ForeColor OrElse lineBackColor <> ProgressAndErrorsList.BackColor Then
            ProgressAndErrorsList.SelectionStart = ProgressAndErrorsList.TextLength - lineText.Length
            ProgressAndErrorsList.SelectionLength = lineText.Length

            '-change the text and background color for the text just added
            If textColor <> ProgressAndErrorsList.ForeColor Then
                ProgressAndErrorsList.SelectionColor = textColor
            End If
            If lineBackColor <> ProgressAndErrorsList.BackColor Then
                ProgressAndErrorsList.SelectionBackColor = lineBackColor
            End If

        End If

        '-add a line break
        ProgressAndErrorsList.AppendText(vbCrLf)

        ProgressAndErrorsList.ScrollToCaret()
    End Sub

#End Region  '" BREEZE MESSAGES HANDLERS "

#Region " PROGRESS OF CORRECTIONS HANDLERS "

    ''' <summary>
    ''' Receives generator progress, possibly on the worker thread, and forwards both the percentage
    ''' and the record description.
    ''' </summary>
    Private Sub ProgressEventHandler(ByVal sender As Object, ByVal e As MATSComplianceGenerator.ProgressEventArgs)
        '-not calling ReportProgress(e.PercentDone), in order to see the actual
        'description of a record
        CreateFileBackgroundWorker.ReportProgress(e.PercentDone, e.Description)
        ' Cancel reaches the generator through e.Cancel, so it stops at its next progress report.
        If CreateFileBackgroundWorker.CancellationPending Then
            e.Cancel = True
        End If
    End Sub

#End Region  '" PROGRESS OF CORRECTIONS HANDLERS "


End Class
End Namespace
