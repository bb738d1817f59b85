Imports System.Windows.Forms
Imports Xceed.Grid
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General
Imports System.IO
Imports System.ComponentModel
Imports System.Drawing
Imports System.Threading
Imports Lantarel.Common.General.UtilityMethods


Namespace Lantarel.Breeze.UI
''' <summary>
''' UI panel that builds InputOptions for the selected QFU and runs EmissionsGenerator on a
''' BackgroundWorker or inline. Results are shown as coloured lines in the message list.
''' </summary>
Public Class EmissionsGeneratorUI

    'things needed to generate emissions data
    Public ReadOnly IsMultiThreaded As Boolean = True
    ''' <summary>
    ''' Setup must be called before Start is clicked. DoStartStuff reads this field without checking
    ''' for Nothing.
    ''' </summary>
    Private mSelectedQFU As UserQFU


    'event raised when we are about to start generating emissions data (BUT NOT SO SOON FOR MULTITHREADED APP)
    'Containers e.g. Code Builder, can subscribe to this and use it to close database connections so that we don't hold a lock
    'on the database as we update it and possibly try to write a SQLite journal file
    Public Event GenerationStarting(ByVal sender As Object, ByVal e As EventArgs)

    'event raised when finished (including on error)
    Public Event GenerationCompleted(ByVal sender As Object, ByVal e As EventArgs)

    'sets what the generator works on, by QFU
    Public Sub Setup(ByVal selectedQFU As UserQFU)
        mSelectedQFU = selectedQFU
    End Sub

#Region "Start/Cancel buttons"
    'this creates all the inputs to EmissionsGenerator and then:
    '   if multithreaded starts running only if it isn't already busy
    '   if not multithreaded calls GenerateEmissionsData
    Private Sub buttonStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonStart.Click
        Dim inputs As InputOptions = Nothing

        'do these UI things regardless
        inputs = DoStartStuff() 'this assembles all the inputs for the emissions generator

        If IsMultiThreaded Then
            'there can only be 1 instance of the background worker being run at a time
            If Me.CreateXMLBackgroundWorker.IsBusy Then
                MsgBox("Please wait. Another emissions file is being generated.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            Else
                'this calls CreateXMLBackgroundWorker_DoWork in another thread, when done, calls
                'CreateXMLBackgroundWorker_RunWorkerCompleted
                Me.CreateXMLBackgroundWorker.RunWorkerAsync(inputs) 'the parameter gets passed to DoWork
            End If

        Else
            'single threaded

            'this does all the work in the current thread
            Dim res As EmissionsGenerator.EmissionsGenerationResult = GenerateEmissionsData(inputs)
            'do these UI things afterwards
            DoDoneStuff(res)
        End If

    End Sub

    'this just tells the background worker to cancel
    Private Sub buttonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonCancel.Click
        ' CancelAsync needs WorkerSupportsCancellation, which the designer sets. The pending check
        ' avoids asking twice.
        If Me.CreateXMLBackgroundWorker.IsBusy And Me.CreateXMLBackgroundWorker.CancellationPending = False Then
            Me.CreateXMLBackgroundWorker.CancelAsync()
        End If
    End Sub

    'this is what the background worker calls, THIS IS SEPARATE THREAD SO DON'T UPDATE CONTROLS
    Private Sub CreateXMLBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles CreateXMLBackgroundWorker.DoWork
        Dim res As EmissionsGenerator.EmissionsGenerationResult = GenerateEmissionsData(CType(e.Argument, InputOptions))
        ' Passed through e.Result so RunWorkerCompleted on the UI thread can read the outcome.
        e.Result = res
    End Sub

    'this is what the background worker raises as progress changes, it runs on same thread that started the background worker so UI updates are OK
    Private Sub CreateXMLBackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles CreateXMLBackgroundWorker.ProgressChanged
        'This gets the % for the progress bar through e.ProgressPercentage
        'and for a text description, which is what we'll just pass back as UserToken as object
        If e.ProgressPercentage >= 0 Then
            ' ProgressBar.Value accepts only 0 to 100, and message reports arrive with -1, so
            ' those must skip this line.
            Me.ProgressBar1.Value = e.ProgressPercentage
        End If

        If Not (e.UserState Is Nothing) Then
            If TypeOf e.UserState Is Lantarel.Common.General.MessageEventArgs Then
                'handle this msg object

                Dim msg As MessageEventArgs = CType(e.UserState, Lantarel.Common.General.MessageEventArgs)

                Dim textColor As Color = Me.ProgressAndErrorsList.ForeColor
                Dim backColor As Color = Me.ProgressAndErrorsList.BackColor
                If msg.IsError Then
                    textColor = Drawing.Color.Red
                Else
                    textColor = Drawing.Color.DarkBlue
                End If

                ' DebugPopup and DialogBox messages get a yellow background so they stand out from
                ' ordinary progress lines.
                If msg.DisplayToUser = UserDisplayLevel.DebugPopup OrElse msg.DisplayToUser = UserDisplayLevel.DialogBox Then
                    backColor = Drawing.Color.Yellow
                End If

                'because these messages their level being 0 (don't display to user) will be filtered out
                'before getting here, we know need to show ALL other categories

                AddMsgLine("    " & msg.BasicText, textColor, backColor)
                ' This dialog is shown while the worker keeps running, so more messages can be
                ' added to the list behind it.
                If msg.DisplayToUser = UserDisplayLevel.DebugPopup Then
                    'BEING MULTITHREADED, CALLING A DIALOG LETS MULTIPLE MESSAGES BE RAISED EVEN WHILE THE DIALOG IS SHOWING!!!!
                    MsgBox(msg.BasicText, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                End If
                msg = Nothing

            Else
                'handle anything being passed as non-Lantarel Message object up
                'this just a string message to display in the list
                Try
                    ' Any failure in ToString is swallowed so one bad progress object cannot stop
                    ' later updates.
                    Dim s As String = e.UserState.ToString()
                    ' A negative percentage means the string came through the message path rather
                    ' than as a progress description, so it is indented and shown red.
                    If e.ProgressPercentage >= 0 Then
                        AddMsgLine(s)
                    Else
                        AddMsgLine("    " & s, Drawing.Color.Red)
                    End If
                Catch ex As System.Exception
                End Try
            End If

        End If

    End Sub

    'this is what the background worker raises as it completes, it runs on same thread that started the background worker so UI updates are OK
    'this shows some UI stuff at the end of running
    Private Sub CreateXMLBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles CreateXMLBackgroundWorker.RunWorkerCompleted

        'this converts from e.Result back into the result we need
        Dim res As EmissionsGenerator.EmissionsGenerationResult = EmissionsGenerator.EmissionsGenerationResult.FailedWithUnhandledException
        If e.Cancelled Then res = EmissionsGenerator.EmissionsGenerationResult.Cancelled
        If e.Error Is Nothing AndAlso Not e.Cancelled Then res = CType(e.Result, EmissionsGenerator.EmissionsGenerationResult)

        ' GenerateEmissionsData catches its own exceptions, so e.Error is set only when something
        ' outside that Try throws.
        If Not (e.Error Is Nothing) Then
            AddMsgLine(String.Format("Aborted with error. {0} [BUI-0016]", e.Error.Message), Drawing.Color.Red)
        ElseIf e.Cancelled Then
            AddMsgLine("(cancelled)", Drawing.Color.Red)
        End If

        ' Runs for success, failure and cancellation alike, because it is what re-enables Start
        ' and hides Cancel.
        DoDoneStuff(res)
    End Sub
#End Region


#Region "Setup before, and Cleanup after, generating emissions data"
    'this does init of UI and then assembles all the inputs returns them
    Private Function DoStartStuff() As InputOptions

        'UI updates BEFORE generating emissions data
        'UseWaitCursor is entire form but I don't mind that since nothing else is clickable
        Me.UseWaitCursor = True
        ' Raised on the UI thread before the worker starts, so subscribers can close database
        ' connections before generation opens them.
        RaiseEvent GenerationStarting(Me, New EventArgs)
        Me.buttonCancel.Enabled = True
        Me.buttonCancel.Visible = True
        Me.buttonStart.Enabled = False
        Me.ProgressBar1.Visible = True
        Me.ProgressAndErrorsList.ResetText()

        'setup files (create new log and XML file names each time you RE-run(second+)

        Dim nowTimestamp As Date = Date.Now
        ' The same nowTimestamp is used for both names so the XML file and its log can be matched
        ' to one run.
        Me.txtEmissionsFile.Text = EmissionsGenerator.GetNewXMLFilename(mSelectedQFU.FirstDateInQuarter, mSelectedQFU.CandidatesFolder, mSelectedQFU.ORIS, mSelectedQFU.UnitID, nowTimestamp)
        Me.txtLogFile.Text = EmissionsGenerator.GetNewLogFilename(mSelectedQFU.LogsFolder, nowTimestamp)

        Dim inputs As New InputOptions

        inputs.FirstDateInQuarter = Me.mSelectedQFU.FirstDateInQuarter
        inputs.BreezeUnitFolder = Me.mSelectedQFU.UnitFolder
        inputs.BreezeOfficialDataFolder = Me.mSelectedQFU.OfficialDataFolder
        inputs.BreezeWorkingFolder = Me.mSelectedQFU.WorkFolder
        inputs.BreezeCandidateEDRsFolder = Me.mSelectedQFU.CandidatesFolder

        inputs.CedarConfigDB = Me.mSelectedQFU.ConfigDB
        inputs.CedarDataDB = Me.mSelectedQFU.DataDB
        inputs.CedarUserDB = Me.mSelectedQFU.UserDB
        inputs.SQLSiteID = Me.mSelectedQFU.SQLSiteID
        inputs.SQLConfigConnection = Me.mSelectedQFU.SQLConfigConnection
        inputs.SQLDataConnection = Me.mSelectedQFU.SQLDataConnection
        inputs.SQLShortTermDataConnection = Me.mSelectedQFU.SQLShortTermDataConnection

        'sets some basic output options with what the plugin-in allows
        inputs.StopForErrors = Me.chkStopForErrors.Checked
        inputs.MakeCsvFiles = Me.chkMakeCsvFiles.Checked
        ' These two inputs read the text boxes just filled above, so the file names must be set
        ' before this point.
        inputs.EmissionsFile = Me.txtEmissionsFile.Text
        inputs.LogFile = Me.txtLogFile.Text

        ' This must run before MonPlanFileToUse is read, or the input would get whatever value was
        ' left from an earlier search.
        mSelectedQFU.FindMonPlanFileToUse()
        inputs.MonPlanFileToLoad = mSelectedQFU.MonPlanFileToUse

        inputs.ORIS = Me.mSelectedQFU.ORIS
        inputs.UnitID = Me.mSelectedQFU.UnitID


        'baby step in this for now, something can override later:
        inputs.QAData = Nothing

        inputs.RoundOpTimesToQuarterHour = False
        inputs.SubmissionComment = Nothing

        'need new objects since we are going to pass this thread a List that ANOTHER thread could be modifying
        Dim LKAnalyzerUsagePeriods As New List(Of Lantarel.Breeze.General.ILKAnalyzerUsagePeriod)
        For Each lkUse As BreezeConfigFacilityUnitLKAnalyzerUsagePeriod In mSelectedQFU.LKAnalyzerUsagePeriods
            LKAnalyzerUsagePeriods.Add(lkUse.Clone2)
        Next
        inputs.LKAnalyzerUsagePeriods = LKAnalyzerUsagePeriods

        Dim DataImportOverridePeriods As New List(Of Lantarel.Breeze.General.IDataImportOverridePeriod)
        For Each period As BreezeConfigFacilityUnitDataImportOverridePeriod In Me.mSelectedQFU.DataImportOverridePeriods
            DataImportOverridePeriods.Add(period.Clone2)
        Next
        inputs.DataImportOverridePeriods = DataImportOverridePeriods

        Dim SubpartTTTTUnits As New List(Of Lantarel.Breeze.General.BreezeConfigSubpartTTTTUnit)
        For Each STTTTUnit As Lantarel.Breeze.General.BreezeConfigSubpartTTTTUnit In Me.mSelectedQFU.SubpartTTTTUnits
            SubpartTTTTUnits.Add(STTTTUnit.Clone2)
        Next
        inputs.SubpartTTTTUnits = SubpartTTTTUnits


        Return inputs

    End Function

    'this does UI stuff after generating emissions data
    Private Sub DoDoneStuff(ByVal result As EmissionsGenerator.EmissionsGenerationResult)
        ' Raised before any message box, so containers can reopen what they closed without waiting
        ' for the user to dismiss the dialog.
        RaiseEvent GenerationCompleted(Me, New EventArgs)
        Me.UseWaitCursor = False

        ' There is no Case Else, so any other result value ends the run silently apart from the
        ' button reset below.
        Select Case result
            Case EmissionsGenerator.EmissionsGenerationResult.Cancelled
                AddMsgLine("Cancelled.", Drawing.Color.Red)
            Case EmissionsGenerator.EmissionsGenerationResult.Failed, EmissionsGenerator.EmissionsGenerationResult.FailedWithUnhandledException
                AddMsgLine("Failed.", Drawing.Color.Red)
                MsgBox("Unable to generate emissions data. See errors. The log file may contain additional information about errors.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            Case EmissionsGenerator.EmissionsGenerationResult.SuccessWithErrors
                MsgBox("Generated emissions data, but see errors. The log file may contain additional information about errors.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            Case EmissionsGenerator.EmissionsGenerationResult.SuccessNoErrors
                MsgBox("Successfully generated emissions data.", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End Select

        ' Because MsgBox is modal, the buttons are restored only after the user closes the result
        ' dialog.
        Me.buttonCancel.Enabled = False
        Me.buttonCancel.Visible = False
        Me.buttonStart.Enabled = True
        Me.ProgressBar1.Visible = False

    End Sub
#End Region


    'makes a new generator and calls it, this is called from a single thread or as backgroundworker_dowork
    Private Function GenerateEmissionsData(ByVal inputs As InputOptions) As EmissionsGenerator.EmissionsGenerationResult
        Dim gen As New EmissionsGenerator
        Try
            ' LantarelMessage is a shared event, so while attached this panel receives every
            ' message raised anywhere in the process, not only from this generator.
            AddHandler Lantarel.Common.General.MessageRaising.LantarelMessage, AddressOf Me.BreezeMessageEventHandler
            AddHandler gen.ReportProgress, AddressOf Me.ProgressEventHandler
            gen.SuppressSimilarMessages = True
            gen.InputOptions = inputs
            Return gen.GenerateEmissionsData

        Catch ex As Exception
            ' Raised inside Catch, before Finally detaches the handler, so this failure still
            ' reaches the message list.
            Lantarel.Common.General.MessageRaising.RaiseMessage(SeverityLevel.FatalError, UserDisplayLevel.DebugPopup, "BUI-0011", "FAILED. " & ex.Message)
            Return EmissionsGenerator.EmissionsGenerationResult.FailedWithUnhandledException

        Finally
            ' Both handlers are removed in Finally so a failed run does not leave this control
            ' subscribed to the shared event and to a discarded generator.
            RemoveHandler gen.ReportProgress, AddressOf Me.ProgressEventHandler
            RemoveHandler Lantarel.Common.General.MessageRaising.LantarelMessage, AddressOf Me.BreezeMessageEventHandler
        End Try
    End Function

    'this is called when a message is raised while generating
    Private Sub BreezeMessageEventHandler(ByVal sender As Object, ByVal e As Lantarel.Common.General.MessageEventArgs)
        ' Only errors and user-facing messages are forwarded. The -1 percentage tells
        ' ProgressChanged to leave the bar alone and mark plain strings as errors.
        If e.Severity = SeverityLevel.UserError OrElse e.Severity = SeverityLevel.FatalError OrElse e.DisplayToUser <> UserDisplayLevel.None Then
            'display this msg in our list of stuff happening
            Me.CreateXMLBackgroundWorker.ReportProgress(-1, e)
        End If
    End Sub

    'this is called by the local generator when it calls progress
    Private Sub ProgressEventHandler(ByVal sender As Object, ByVal e As EmissionsGenerator.ProgressEventArgs)
        ' This runs on the worker thread. Cancellation only reaches the generator through
        ' e.Cancel, so it stops no sooner than its next progress report.
        Me.CreateXMLBackgroundWorker.ReportProgress(e.PercentDone, e.Description)
        If Me.CreateXMLBackgroundWorker.CancellationPending Then
            e.Cancel = True
        End If
    End Sub

    'add a line with the current message
    Private Sub AddMsgLine(ByVal text As String)
        AddMsgLine(text, Me.ProgressAndErrorsList.ForeColor, Me.ProgressAndErrorsList.BackColor)
    End Sub
    'add a line with the current message
    Private Sub AddMsgLine(ByVal text As String, ByVal textColor As Color)
        AddMsgLine(text, textColor, Me.ProgressAndErrorsList.BackColor)
    End Sub
    'add a line with the current message
    Private Sub AddMsgLine(ByVal text As String, ByVal textColor As Color, ByVal backColor As Color)
        ' The text is appended first and then selected back by its length to recolour it. For
        ' example, if TextLength is 120 after appending 20 characters, the selection starts at
        ' 100.
        Me.ProgressAndErrorsList.AppendText(text)

        'if we have a non-default highlight color
        If textColor <> Me.ProgressAndErrorsList.ForeColor OrElse backColor <> Me.ProgressAndErrorsList.BackColor Then
            'go back to the start of this piece of text and update it with different font and back color
            Me.ProgressAndErrorsList.SelectionStart = Me.ProgressAndErrorsList.TextLength - text.Length
            Me.ProgressAndErrorsList.SelectionLength = text.Length
            If textColor <> Me.ProgressAndErrorsList.ForeColor Then
                Me.ProgressAndErrorsList.SelectionColor = textColor
            End If
            If backColor <> Me.ProgressAndErrorsList.BackColor Then
                Me.ProgressAndErrorsList.SelectionBackColor = backColor
            End If
        End If

        ' The newline is added after colouring so the coloured selection covers only the message
        ' text.
        Me.ProgressAndErrorsList.AppendText(vbNewLine)
        Me.ProgressAndErrorsList.ScrollToCaret()
    End Sub

    'clears out all text and lines display
    Private Sub buttonClearMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonClearMsgs.Click
        Me.ProgressAndErrorsList.Clear()
    End Sub
    'shell open the emissions xml file
    Private Sub buttonOpenEmissionsFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOpenEmissionsFile.Click
        ShellOpenFile(Me.txtEmissionsFile.Text)
    End Sub

    'shell open the log file
    Private Sub buttonOpenLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOpenLogFile.Click
        ShellOpenFile(Me.txtLogFile.Text)
    End Sub

    'helper
    Private Sub ShellOpenFile(ByVal filename As String)
        If File.Exists(filename) Then
            OpenFileWithApp(filename, Me.Handle.ToInt32)
        Else
            MsgBox("File does not exist.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End If
    End Sub

    Private Sub EmissionsGeneratorUI_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Fills the width minus the margins. With Width 609 and margins of 4 and 4, the list is
        ' 601 wide. The height runs from Top to the bottom margin: 346 - 209 - 4 = 133.
        Me.ProgressAndErrorsList.Width = Me.Width - (Me.ProgressAndErrorsList.Margin.Left + Me.ProgressAndErrorsList.Margin.Right)
        Me.ProgressAndErrorsList.Height = Me.Height - Me.ProgressAndErrorsList.Top - Me.ProgressAndErrorsList.Margin.Bottom
    End Sub

    Private Sub chkStopForErrors_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStopForErrors.CheckedChanged
        ' The extra log file option is shown the first time this box is unchecked and is never
        ' hidden again, even if it is rechecked.
        If Me.chkStopForErrors.Checked = False Then
            Me.chkMakeCsvFiles.Visible = True
        End If
    End Sub

End Class

End Namespace
