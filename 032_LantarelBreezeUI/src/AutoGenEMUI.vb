' A form that runs one emissions-file generation for a selected unit and quarter, shows its
' progress and messages, copies the result to a requested filename, and then closes itself after a
' countdown. Setup has to be called before Start, because the inputs are built from the unit
' passed to Setup. Start builds the options, then runs the generator either on the background
' worker or directly. Both paths end in DoDoneStuff, which reads the generated file's name from
' mInputs. Generator progress and shared library messages are passed through the worker's
' ReportProgress, so all label and progress-bar changes happen in the ProgressChanged handler on
' the UI thread.
Namespace Lantarel.Breeze.UI
Public Class AutoGenEMUI

#Region "Fields"
  Public ReadOnly IsMultiThreaded As Boolean = True
  Private mSelectedQFU As UserQFU
  Private mFinalFilename As String
  Private mStripOutXmlComments As Boolean
  Private mInputs As EmissionsMain.InputOptions = Nothing
  ''' <summary>
  ''' This is the tick limit the close timer must exceed. DelayWindowClose raises it to 60.
  ''' </summary>
  Private mSecondsAfterDoneBeforeClose As Integer = 10
  ''' <summary>
  ''' Counts close-timer ticks since the run finished. DelayWindowClose resets it to zero whenever
  ''' the mouse moves over the form.
  ''' </summary>
  Private mCloseWindowTimerTickCount As Integer = 0
  ''' <summary>
  ''' When False, the first timer tick disables the timer and the form stays open.
  ''' </summary>
  Private mAutoCloseWindowWhenDone As Boolean = True
#End Region

#Region "Public Events"
  Public Event GenerationStarting(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Event GenerationCompleted(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

#Region "Public Methods"
  ''' <summary>
  ''' Only stores the values and refreshes the captions. mSelectedQFU must not be Nothing before
  ''' Start, because DoStartStuff dereferences it without checking.
  ''' </summary>
  Public Sub Setup(ByVal selectedQFU As UserQFU, ByVal finalFilename As String, ByVal stripOutXmlComments As Boolean)
    mSelectedQFU = selectedQFU
    mFinalFilename = finalFilename
    mStripOutXmlComments = stripOutXmlComments
    Me.UpdateTitles()
  End Sub

  Public Sub Start()
    ' The busy guard applies only to the worker path, since the direct path finishes before Start
    ' returns.
    If IsMultiThreaded AndAlso CreateXMLBackgroundWorker.IsBusy Then Throw New InvalidOperationException("Cannot start generating an emissions file. Another emissions file is already being generated. [BUI-0040]")
    ' Kept in a field because DoDoneStuff later reads EmissionsFile from it to find the file to
    ' copy.
    mInputs = DoStartStuff()
    If IsMultiThreaded Then
      CreateXMLBackgroundWorker.RunWorkerAsync(mInputs)
    Else
      ' The direct path blocks the calling thread until generation ends.
      Dim result As EmissionsGenerator.EmissionsGenerationResult = GenerateEmissionsData(mInputs)
      DoDoneStuff(result)
    End If
  End Sub
#End Region

#Region "Form Event Handlers"
  Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
    ' Cancelling only sets CancellationPending. ProgressEventHandler turns that into e.Cancel on
    ' the generator's next progress report, so the stop is not immediate.
    If CreateXMLBackgroundWorker.IsBusy And CreateXMLBackgroundWorker.CancellationPending = False Then
      CreateXMLBackgroundWorker.CancelAsync()
    End If
  End Sub
#End Region

#Region "Background Worker Event Handlers"
  Private Sub CreateXMLBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles CreateXMLBackgroundWorker.DoWork
    ' Runs on a worker thread. e.Argument is the InputOptions given to RunWorkerAsync, and the
    ' result placed in e.Result is read back in RunWorkerCompleted.
    Dim result As EmissionsGenerator.EmissionsGenerationResult = GenerateEmissionsData(e.Argument)
    e.Result = result
  End Sub

  Private Sub CreateXMLBackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles CreateXMLBackgroundWorker.ProgressChanged
    ' A negative percentage marks a forwarded message rather than progress, so the bar is left as
    ' it is. For example, BreezeMessageEventHandler reports -1 with a MessageEventArgs.
    If e.ProgressPercentage >= 0 Then
      Me.ProgressBar1.Value = e.ProgressPercentage
    End If
    If e.UserState IsNot Nothing Then
      If TypeOf e.UserState Is Lantarel.Common.General.MessageEventArgs Then
        Dim args As Lantarel.Common.General.MessageEventArgs = CType(e.UserState, Lantarel.Common.General.MessageEventArgs)
        ' Errors and messages meant for the user go to the error label, which also makes it
        ' visible. All other messages only replace the progress text.
        If (args.IsError) OrElse (args.DisplayToUser = Lantarel.Common.General.UserDisplayLevel.AlwaysToUser) OrElse _
                                 (args.DisplayToUser = Lantarel.Common.General.UserDisplayLevel.ErrorToUser) Then
          SetErrorText(args.BasicText)
        Else
          SetProgressText(args.BasicText)
        End If
        args = Nothing
      Else
        ' Any other UserState, such as a progress description string, is shown as progress when
        ' the percentage is non-negative and as an error otherwise. An exception from ToString is
        ' swallowed.
        Try
          Dim text As String = e.UserState.ToString
          If e.ProgressPercentage >= 0 Then
            SetProgressText(text)
          Else
            SetErrorText(text)
          End If
        Catch ex As Exception

        End Try
      End If
    End If
  End Sub

  Private Sub CreateXMLBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles CreateXMLBackgroundWorker.RunWorkerCompleted
    ' The default covers the e.Error case. Error and Cancelled are tested before e.Result is read,
    ' because reading Result throws when either is set.
    Dim result As EmissionsGenerator.EmissionsGenerationResult = EmissionsGenerator.EmissionsGenerationResult.FailedWithUnhandledException
    If e.Error IsNot Nothing Then
      SetErrorText(String.Format("Aborted with error. {0} [BUI-0044]", e.Error.Message))
    ElseIf e.Cancelled Then
      SetProgressText("Cancelled.")
      result = EmissionsGenerator.EmissionsGenerationResult.Cancelled
    Else
      result = CType(e.Result, EmissionsGenerator.EmissionsGenerationResult)
    End If
    DoDoneStuff(result)
  End Sub
#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Runs on the UI thread before any work starts. Both filenames come from the same timestamp, and
  ''' the XML file is named inside the unit's candidates folder.
  ''' </summary>
  Private Function DoStartStuff() As EmissionsMain.InputOptions
    Me.UseWaitCursor = True

    RaiseEvent GenerationStarting(Me, New EventArgs)

    Me.buttonCancel.Enabled = True
    Me.ProgressBar1.Visible = True
    Dim nowTimestamp As Date = Date.Now
    Dim newXmlFilename As String = EmissionsGenerator.GetNewXMLFilename(mSelectedQFU.FirstDateInQuarter, mSelectedQFU.CandidatesFolder, mSelectedQFU.ORIS, mSelectedQFU.UnitID, nowTimestamp)
    Dim newLogFilename As String = EmissionsGenerator.GetNewLogFilename(mSelectedQFU.LogsFolder, nowTimestamp)
    Dim inputs As New EmissionsMain.InputOptions
    inputs.FirstDateInQuarter = mSelectedQFU.FirstDateInQuarter
    inputs.BreezeUnitFolder = mSelectedQFU.UnitFolder
    inputs.BreezeOfficialDataFolder = mSelectedQFU.OfficialDataFolder
    inputs.BreezeWorkingFolder = mSelectedQFU.WorkFolder
    inputs.BreezeCandidateEDRsFolder = mSelectedQFU.CandidatesFolder
    inputs.CedarConfigDB = mSelectedQFU.ConfigDB
    inputs.CedarDataDB = mSelectedQFU.DataDB
    inputs.CedarUserDB = mSelectedQFU.UserDB
    inputs.SQLSiteID = mSelectedQFU.SQLSiteID
    inputs.SQLConfigConnection = mSelectedQFU.SQLConfigConnection
    inputs.SQLDataConnection = mSelectedQFU.SQLDataConnection
    inputs.SQLShortTermDataConnection = mSelectedQFU.SQLShortTermDataConnection
    inputs.StopForErrors = False
    inputs.MakeCsvFiles = False
    inputs.EmissionsFile = newXmlFilename
    inputs.LogFile = newLogFilename
    inputs.LKAnalyzerUsagePeriods = Nothing   'use what's in the breeze config db.
    inputs.DataImportOverridePeriods = Nothing
    ' Must run before MonPlanFileToUse is read on the next line.
    mSelectedQFU.FindMonPlanFileToUse()
    inputs.MonPlanFileToLoad = mSelectedQFU.MonPlanFileToUse
    inputs.ORIS = mSelectedQFU.ORIS
    inputs.UnitID = mSelectedQFU.UnitID
    inputs.QAData = Nothing
    inputs.RoundOpTimesToQuarterHour = False
    inputs.SubmissionComment = Nothing
    inputs.XmlComment = " Generated from command line "

    ' Each period is passed through Clone2 into a new list, so the inputs hold their own list
    ' instead of the unit's collection.
    Dim lkPeriods As New List(Of General.ILKAnalyzerUsagePeriod)
    For Each period As General.BreezeConfigFacilityUnitLKAnalyzerUsagePeriod In mSelectedQFU.LKAnalyzerUsagePeriods
      lkPeriods.Add(period.Clone2)
    Next
    inputs.LKAnalyzerUsagePeriods = lkPeriods

    Dim overridePeriods As New List(Of General.IDataImportOverridePeriod)
    For Each period As General.BreezeConfigFacilityUnitDataImportOverridePeriod In mSelectedQFU.DataImportOverridePeriods
      overridePeriods.Add(period.Clone2)
    Next
    inputs.DataImportOverridePeriods = overridePeriods

    Return inputs
  End Function

  ''' <summary>
  ''' Raises GenerationCompleted before any UI cleanup or file copy. The copy is attempted only when
  ''' a final filename was given and the generated file exists. It overwrites any existing file, and
  ''' its errors are swallowed.
  ''' </summary>
  Private Sub DoDoneStuff(ByVal result As EmissionsGenerator.EmissionsGenerationResult)

    RaiseEvent GenerationCompleted(Me, New EventArgs)

    Me.UseWaitCursor = False
    If String.IsNullOrEmpty(mFinalFilename) = False Then
      Try
        If System.IO.File.Exists(mInputs.EmissionsFile) Then
          System.IO.File.Copy(mInputs.EmissionsFile, mFinalFilename, True)
          ' Comments are removed only from the copy, so the file in the candidates folder keeps
          ' them.
          If mStripOutXmlComments Then
            Lantarel.Common.General.StringRoutines.RemoveXmlCommentsFromFile(mFinalFilename)
          End If
        End If
      Catch ex As Exception
      End Try
    End If
    ' Success leaves "Done." in place. Cancelled and failed results overwrite it in the Select
    ' below.
    Me.SetProgressText("Done.")
    Select Case result
      Case EmissionsGenerator.EmissionsGenerationResult.Cancelled
        Me.SetProgressText("Cancelled.")
        Me.ProgressBar1.Value = Me.ProgressBar1.Maximum
        Me.ProgressBar1.Visible = False
      Case EmissionsGenerator.EmissionsGenerationResult.Failed
        Me.SetProgressText("Failed.")
      Case EmissionsGenerator.EmissionsGenerationResult.FailedWithUnhandledException
        Me.SetProgressText("Failed.")
      Case EmissionsGenerator.EmissionsGenerationResult.SuccessNoErrors
      Case EmissionsGenerator.EmissionsGenerationResult.SuccessWithErrors
    End Select
    Me.buttonCancel.Enabled = False
    Me.buttonCancel.Visible = False

    ' Starts the auto-close countdown handled in CloseWindowTimer_Tick.
    Me.CloseWindowTimer.Enabled = True

  End Sub

  ''' <summary>
  ''' Runs on the worker thread, or on the caller's thread in the direct path. Finally still runs
  ''' after the Return inside Try. Because Catch runs before Finally, the BUI-0045 message is raised
  ''' while the handler is still attached, so it reaches the error label.
  ''' </summary>
  Private Function GenerateEmissionsData(ByVal inputs As EmissionsMain.InputOptions) As EmissionsGenerator.EmissionsGenerationResult
    Dim generator As New EmissionsGenerator
    Try
      ' LantarelMessage is a shared event. The handler is attached only for this run and detached
      ' in Finally, so messages raised after the run no longer reach this form.
      AddHandler Lantarel.Common.General.MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler
      AddHandler generator.ReportProgress, AddressOf ProgressEventHandler
      generator.SuppressSimilarMessages = True
      generator.InputOptions = inputs
      Return generator.GenerateEmissionsData()
    Catch ex As Exception
      Dim result As EmissionsGenerator.EmissionsGenerationResult = EmissionsGenerator.EmissionsGenerationResult.FailedWithUnhandledException
      Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel._ERROR, Lantarel.Common.General.UserDisplayLevel.AlwaysToUser, "BUI-0045", "FAILED. " & ex.Message)
      Return result
    Finally
      RemoveHandler generator.ReportProgress, AddressOf ProgressEventHandler
      RemoveHandler Lantarel.Common.General.MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler
    End Try
  End Function

  ''' <summary>
  ''' Forwards fatal and error messages, plus any message whose display level is not NeverToUser.
  ''' The -1 percentage keeps the progress bar unchanged, and ReportProgress moves the message to
  ''' the UI thread.
  ''' </summary>
  Private Sub BreezeMessageEventHandler(ByVal sender As Object, ByVal e As Lantarel.Common.General.MessageEventArgs)
    If e.Severity = Lantarel.Common.General.SeverityLevel._FATAL OrElse _
       e.Severity = Lantarel.Common.General.SeverityLevel._ERROR OrElse _
       e.DisplayToUser <> Lantarel.Common.General.UserDisplayLevel.NeverToUser Then
      CreateXMLBackgroundWorker.ReportProgress(-1, e)
    End If
  End Sub

  Private Sub ProgressEventHandler(ByVal sender As Object, ByVal e As EmissionsGenerator.ProgressEventArgs)
    ' Besides forwarding progress, this polls for cancellation. Setting e.Cancel is the only route
    ' from the Cancel button to the generator.
    CreateXMLBackgroundWorker.ReportProgress(e.PercentDone, e.Description)
    If CreateXMLBackgroundWorker.CancellationPending Then
      e.Cancel = True
    End If
  End Sub

  Private Sub SetProgressText(ByVal text As String)
    Me.lblProgress.Text = text
  End Sub

  Private Sub SetErrorText(ByVal text As String)
    Me.lblError.Text = text
    Me.lblError.Visible = True
  End Sub

  Private Sub SetUnitText(ByVal text As String)
    Me.lblUnit.Text = text
  End Sub

  ''' <summary>
  ''' Moving the mouse over the form postpones auto-close.
  ''' </summary>
  Private Sub AutoGenEMUI_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
    DelayWindowClose()
  End Sub

  Private Sub DelayWindowClose()
    Me.Opacity = 100
    ' Restarts the count and raises the limit, so the form needs 61 more ticks without mouse
    ' movement before it closes.
    mCloseWindowTimerTickCount = 0
    mSecondsAfterDoneBeforeClose = 60
    ' Keeps Cancel visible during a run, while it is still enabled. After DoDoneStuff disables it,
    ' Cancel stays hidden.
    Me.buttonCancel.Visible = Me.buttonCancel.Enabled
  End Sub

  Private Sub AutoGenEMUI_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Setup also calls UpdateTitles, so captions are correct whichever of Setup and Load happens
    ' first.
    Call UpdateTitles()
  End Sub

  Private Sub UpdateTitles()
    Me.Text = My.Application.Info.ProductName & " - Auto"
    If mSelectedQFU IsNot Nothing Then
      Dim unitcaption As String = Me.mSelectedQFU.UnitID
      ' Stack and pipe IDs are shown as they are, and other IDs get the "Unit " prefix. For
      ' example, unit 1 in the second quarter gives "facility - Unit 1 - year qtr 2".
      If General.UnitStackPipeIDFunctions.IsStackOrPipeID(mSelectedQFU.UnitID) = False Then unitcaption = "Unit " & unitcaption

      Dim caption As String = String.Format("{0} - {1} - {2} qtr {3}", _
                                  Me.mSelectedQFU.FacilityName, unitcaption, _
                                  Me.mSelectedQFU.FirstDateInQuarter.Year, Lantarel.Common.General.CalendarRoutines.GetQuarterNumber(Me.mSelectedQFU.FirstDateInQuarter))
      Me.lblUnit.Text = caption
    End If
  End Sub

  Private Sub CloseWindowTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseWindowTimer.Tick
    If mAutoCloseWindowWhenDone = False Then Me.CloseWindowTimer.Enabled = False
    mCloseWindowTimerTickCount += 1
    ' The count must exceed the limit, so with the default of 10 the form closes on the 11th tick.
    If mCloseWindowTimerTickCount > mSecondsAfterDoneBeforeClose AndAlso mAutoCloseWindowWhenDone Then
      Me.Close()
    End If
  End Sub
#End Region

End Class
End Namespace
