Imports System.ComponentModel
Imports System.IO
Imports System.Text

Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.QACertMain

Namespace Lantarel.Breeze.UI
''' <summary>
''' User control for generating qualification percentage.
''' </summary>
Public Class QualificationPercentUpdateUI
    Public ReadOnly IsMultiThreaded As Boolean = True

    Private mSelectedQFU As UserQFU

    'initialized when not null, it is assigned a logging method for use
    'during the background worker thread
    Private WriteLineToLog As WriteToLogDelegate

#Region "Setup Methods"
    Public Sub Setup(ByVal selectedQFU As UserQFU)
        mSelectedQFU = selectedQFU
    End Sub
#End Region

#Region "Button Handlers"
    ''' <summary>
    ''' Starts the regeneration of the qualification percentages
    ''' </summary>
    Private Sub buttonStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonStart.Click
        ' RunWorkerAsync throws InvalidOperationException while the worker is busy, so a second
        ' click only warns and never starts a second run.
        If bgwCreateQualificationXML.IsBusy Then
            MsgBox("Please wait.  Another qualification file is being generated.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        Else
            ' The selection is captured in the argument object here, so a later Setup call does
            ' not change the QFU the running worker uses.
            bgwCreateQualificationXML.RunWorkerAsync(New bgwQualificationArguments(mSelectedQFU))
        End If
    End Sub
    ''' <summary>
    ''' Opens the log file
    ''' </summary>
    Private Sub buttonOpenLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOpenLogFile.Click
        ShellOpenFile(txtLogFile.Text)
    End Sub
    ''' <summary>
    ''' Opens the qualification file
    ''' </summary>
    Private Sub buttonOpenQualificationFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOpenQualificationFile.Click
        ShellOpenFile(txtQualificationFile.Text)
    End Sub
#End Region

#Region "Background Worker Methods"
    ''' <summary>
    ''' Arguments passed to the bgwCreateQualificationXML_DoWork function.
    ''' </summary>
    ''' <remarks>Allows everything to have One argument.</remarks>
    Private Class bgwQualificationArguments
        Friend QFU As UserQFU
        Friend Sub New(ByVal selection As UserQFU)
            QFU = selection
        End Sub
    End Class

    ''' <summary>
    ''' Outcomes from the bgwCreateQualificationXML_DoWork function.
    ''' </summary>
    ''' <remarks>Allows everything to have One return argument.</remarks>
    Private Class bgwQualificationResults
        Friend GenerationResult As QualificationGenerationResultsEnum
        Friend Sub New(ByVal result As QualificationGenerationResultsEnum)
            GenerationResult = result
        End Sub
    End Class

    ''' <summary>
    ''' Result for the qualification percent increase
    ''' </summary>
    Private Enum QualificationGenerationResultsEnum
        Success
        NoChange
        QualificationLost
        MissingPriorQualification
        Failed
    End Enum

    ''' <summary>
    ''' Creates the qualifications in a background worker thread.
    ''' </summary>
    ''' <param name="sender">The worker thread</param>
    ''' <param name="e">The arguments and return values used for communication</param>
    Private Sub bgwCreateQualificationXML_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwCreateQualificationXML.DoWork
        ' Any other argument type gives Nothing, which skips all the work below and leaves the
        ' result as Failed.
        Dim bgwArgument As bgwQualificationArguments = TryCast(e.Argument, bgwQualificationArguments)
        Dim resultVal As QualificationGenerationResultsEnum = QualificationGenerationResultsEnum.Failed
        SetProgressBarVisibility(True)
        ' Resets the bar, which still holds 100 from any previous run.
        bgwCreateQualificationXML.ReportProgress(0)

        'setup of the files for initializing the log
        Dim logfilename As String = ""
        Dim qualfilename As String = ""
        Dim logfullpathname As String = ""
        Dim logfile As FileStream = Nothing
        Dim logWriter As StreamWriter = Nothing

        Try
        If (Not bgwArgument Is Nothing) Then

            'create Breeze folders if they don't exist
            Try
                If Not Directory.Exists(bgwArgument.QFU.UnitFolder) Then Directory.CreateDirectory(bgwArgument.QFU.UnitFolder)
                If Not Directory.Exists(bgwArgument.QFU.CandidatesFolder) Then Directory.CreateDirectory(bgwArgument.QFU.CandidatesFolder)
                If Not Directory.Exists(bgwArgument.QFU.LogsFolder) Then Directory.CreateDirectory(bgwArgument.QFU.LogsFolder)

            Catch ex As Exception
                ' Failing to create a folder is reported but does not stop the run. The log
                ' handler is not attached yet, so this message never reaches the log file.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUI-0036", String.Format("Unable to create system paths for qualification generation: {0}", ex.Message))
            End Try

            'setup the log
            Try
                Dim nowtime As Date = Now
                ' Both names share one timestamp so the log and the XML file can be paired. "*" is
                ' replaced and the time uses dots because neither "*" nor ":" is allowed in
                ' Windows file names.
                logfilename = String.Format("{0}_{1}_{2} MP Qual Eval gen{3}.log", bgwArgument.QFU.FirstDateInQuarter.Year, bgwArgument.QFU.ORIS, bgwArgument.QFU.UnitID.Replace("*"c, "X"c), nowtime.ToString("yyyy-MM-dd HH.mm.ss"))
                qualfilename = String.Format("{0}_{1}_{2} MP Qual Eval gen{3}.xml", bgwArgument.QFU.FirstDateInQuarter.Year, bgwArgument.QFU.ORIS, bgwArgument.QFU.UnitID.Replace("*"c, "X"c), nowtime.ToString("yyyy-MM-dd HH.mm.ss"))

                logfullpathname = bgwArgument.QFU.LogsFolder & "\" & logfilename
                SetLogFileText(logfullpathname) 'report back to the gui
                ' FileMode.Create overwrites a file of the same name; the timestamp to the second
                ' keeps names apart between runs.
                logfile = New FileStream(logfullpathname, FileMode.Create)
                ' Encoding.ASCII writes any non-ASCII character as "?".
                logWriter = New StreamWriter(logfile, Encoding.ASCII)
                WriteLogFileHeader(logWriter, qualfilename, logfilename)

                'setup special delegate for handling log output
                WriteLineToLog = New WriteToLogDelegate(AddressOf logWriter.WriteLine)
                'setup Lantarel message event handler for logging
                AddHandler MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler

            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUI-0037", String.Format("Unable to create system paths for qualification generation: {0}", ex.Message))
            End Try


            bgwCreateQualificationXML.ReportProgress(5)
            Dim inputMP As New MonPlanWrapper

            inputMP.ReadFromFile(bgwArgument.QFU.MonPlanFileToUse)

            Dim basemp As MonitoringPlan = inputMP.RawMP

            If basemp Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUI-0038", "Unable to create qualifications without a Monitoring Plan.")
            End If
            bgwCreateQualificationXML.ReportProgress(15)

            ' Attached only around the evaluation call, so its progress is mapped into the 15 to
            ' 95 window.
            AddHandler MonitoringPlanEvaluations.GetQualificationEvaluationProgressChanged, AddressOf EvaluationProgressChanged
            Dim qEvals As MonitoringPlan = MonitoringPlanEvaluations.GetQualificationEvaluations(basemp, bgwArgument.QFU.FirstDateInQuarter.Year, bgwArgument.QFU.OfficialDataFolder)

            RemoveHandler MonitoringPlanEvaluations.GetQualificationEvaluationProgressChanged, AddressOf EvaluationProgressChanged

            Dim outputXML As String = bgwArgument.QFU.CandidatesFolder & "\" & qualfilename


            Dim output As New MonPlanWrapper(qEvals)
            ' The Nothing check short-circuits, so nothing is written when the evaluation produced
            ' no plan.
            If Not qEvals Is Nothing AndAlso output.WriteToFile(outputXML) Then

                '1. Report back the new filename
                SetQualificationFileText(outputXML)

                '2. Report 90% in progress bar

                bgwCreateQualificationXML.ReportProgress(90)

                '.  Determine if there are any changes - changes are where percent is different from the MP file.
                '   Even when a qualification has lost, then percents are lost.
                Dim anyChanges As Boolean = False
                Dim anyLostQualifications As Boolean = False

                ' Any qualification record in the result counts as a change. An end date other
                ' than Date.MaxValue marks it as lost.
                For Each usp As IUnitStackPipe In qEvals.UnitsStacksPipes_
                    For Each mqd As MonitoringQualificationData In usp.MonitoringQualificationData
                        anyChanges = True

                        'one or more qualifications in the qualfile were lost during a previous quarter's qualification test -> end date exists in qualfile
                        If mqd.EndDate_ <> Date.MaxValue Then anyLostQualifications = True
                    Next
                Next


                'determine outcome of results
                If anyLostQualifications Then
                    resultVal = QualificationGenerationResultsEnum.QualificationLost
                ElseIf (Not anyChanges) Then
                    resultVal = QualificationGenerationResultsEnum.NoChange
                Else
                    resultVal = QualificationGenerationResultsEnum.Success
                End If
            Else
                ' Only a missing evaluation result is examined here. A failed write leaves the
                ' result as Failed.
                If qEvals Is Nothing Then
                    If Not basemp Is Nothing Then

                        'look for status changes in the base mp
                        Dim anyPriorQualificationMissing As Boolean = False

                        For Each usp As IUnitStackPipe In basemp.UnitsStacksPipes_
                            For Each mqd As MonitoringQualificationData In usp.MonitoringQualificationData

                                Dim priorQualFound As Boolean = True

                                Select Case mqd.QualificationTypeCode
                                    Case QualTypeCodeType.C1A, QualTypeCodeType.C6A, QualTypeCodeType.C18
                                        ' Only qualifications still open after the first day of
                                        ' the quarter need percents from the prior year.
                                        If mqd.EndDate_ > bgwArgument.QFU.FirstDateInQuarter Then
                                            priorQualFound = False

                                            'one or more qualifications are ongoing, so there must be previous year percents
                                            For Each pct As MonitoringQualPercentData In mqd.Items
                                                ' For an update year Y, only percent records for Y -
                                                ' 1 count.
                                                If pct.QualificationYear_ = bgwArgument.QFU.FirstDateInQuarter.Year - 1 Then
                                                    priorQualFound = True
                                                End If
                                            Next
                                        End If
                                End Select

                                anyPriorQualificationMissing = anyPriorQualificationMissing OrElse (Not priorQualFound)

                            Next
                            ' Stops scanning further units once one is missing; the current unit's
                            ' records are all visited first.
                            If anyPriorQualificationMissing Then Exit For
                        Next
                        ' Otherwise the result stays Failed.
                        If anyPriorQualificationMissing Then resultVal = QualificationGenerationResultsEnum.MissingPriorQualification
                    End If
                End If

            End If
        End If


        Finally
        ' Reported on every path, including when no argument was given.
        bgwCreateQualificationXML.ReportProgress(100)

        'remove the log attachment
        RemoveHandler MessageRaising.LantarelMessage, AddressOf BreezeMessageEventHandler
        If (Not logWriter Is Nothing) Then
            logWriter.WriteLine("--")
            logWriter.WriteLine("--DONE.")
            logWriter.WriteLine("--Result=" + resultVal.ToString)
            logWriter.Close()
        End If
        If (Not logfile Is Nothing) Then
            logfile.Close()
        End If
        ' Cleared so messages raised after this run are ignored by BreezeMessageEventHandler.
        WriteLineToLog = Nothing
        End Try


        ' Read back in RunWorkerCompleted on the UI thread.
        e.Result = New bgwQualificationResults(resultVal)
    End Sub

    ''' <summary>
    ''' Progress bar change method
    ''' </summary>
    ''' <param name="sender">The worker thread</param>
    ''' <param name="e">The arguments (progress percent done) used for communication</param>
    Private Sub bgwCreateQualificationXML_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwCreateQualificationXML.ProgressChanged
        ' Every value sent stays within 0 to 100, the bar's default range.
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Hides the progress bar and records the results of the qualification generation.
    ''' </summary>
    ''' <param name="sender">The worker thread</param>
    ''' <param name="e">The result to use for communication</param>
    Private Sub bgwCreateQualificationXML_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwCreateQualificationXML.RunWorkerCompleted
        ProgressBar1.Visible = False
        Dim resultVal As bgwQualificationResults = Nothing
        If e.Error Is Nothing Then resultVal = TryCast(e.Result, bgwQualificationResults)
        ' A missing result and Failed share one message; the Select below handles only the other
        ' four outcomes.
        If (resultVal Is Nothing OrElse resultVal.GenerationResult = QualificationGenerationResultsEnum.Failed) Then
            MsgBox("Monitoring qualification percentage update failed.", MsgBoxStyle.Critical, My.Application.Info.ProductName)
        Else
            Select Case resultVal.GenerationResult
                Case QualificationGenerationResultsEnum.Success
                    MsgBox("Monitoring qualification percentages successfully created." & vbNewLine & vbNewLine & _
                           "Remember to synchronize the Monitoring Plan used by Breeze with the Monitoring Plan from the Client Tool after the new qualification percentages have been imported.", MsgBoxStyle.Information, My.Application.Info.ProductName)
                Case QualificationGenerationResultsEnum.NoChange
                    MsgBox("There were no calculated monitoring qualification percentage changes.", MsgBoxStyle.Information, My.Application.Info.ProductName)
                Case QualificationGenerationResultsEnum.QualificationLost
                    MsgBox("A monitoring qualification has been lost.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                Case QualificationGenerationResultsEnum.MissingPriorQualification
                    MsgBox("The Monitoring Plan used by Breeze is missing the qualification percentage record(s) for the year prior to the requested update year.  Please verify that Breeze is using the latest Monitoring Plan from the Client Tool.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            End Select
        End If

    End Sub

    Private Sub EvaluationProgressChanged(ByVal sender As Object, ByVal e As MonitoringPlanEvaluations.QualificationEvaluationProgressChangedEvent)
        ' Maps the evaluation's progress into the range 15 to 95. With PercentDone at 50 this
        ' reports 15 + 40 = 55; at 100, 95. CInt rounds half to even.
        bgwCreateQualificationXML.ReportProgress(15 + CInt(e.PercentDone * 0.8))
    End Sub

    ''' <summary>
    ''' Prototype for logging functions - replaces WriteLine(xxx) vs log.writeline(xxx) 
    ''' it allows for a choice of log from any calling thread - important for logging 
    ''' from a background worker thread. 
    ''' </summary>
    Private Delegate Sub WriteToLogDelegate(ByVal str As String)

#End Region

#Region "BackgroundWorker Interface"
    ''' <summary>
    ''' Delegate and method for SetXXXText to be called in the main user thread (rather than background worker thread.
    ''' </summary>
    ''' <param name="name">Filename to update</param>
    Private Delegate Sub SetTextDelegate(ByVal str As String)
    ''' <summary>
    ''' Called from the worker thread. Me.Invoke is synchronous, so the text box shows the log path
    ''' before the log file is created.
    ''' </summary>
    Private Sub SetLogFileText(ByVal name As String)
        'check to see if called from main thread (if invokerequired=false, then yes)
        If Not txtLogFile.InvokeRequired Then
            'setyp with no worries
            txtLogFile.Text = name
        Else
            'setup a delegate and have the main user thread invoke this function (which will have a false invoke required)
            Dim d As New SetTextDelegate(AddressOf SetLogFileText)
            ' Re-enters this method on the UI thread, where InvokeRequired is False.
            Me.Invoke(d, New Object() {name})
        End If
    End Sub
    Private Sub SetQualificationFileText(ByVal name As String)
        'check to see if called from main thread (if invokerequired=false, then yes)
        If Not txtQualificationFile.InvokeRequired Then
            'setyp with no worries
            txtQualificationFile.Text = name
        Else
            'setup a delegate and have the main user thread invoke this function (which will have a false invoke required)
            Dim d As New SetTextDelegate(AddressOf SetQualificationFileText)
            ' Re-enters this method on the UI thread, where InvokeRequired is False; the worker
            ' waits until the text is set.
            Me.Invoke(d, New Object() {name})
        End If
    End Sub
    ''' <summary>
    ''' Delegate and method for SetProgressBarVisibility to be called in the main user thread (rather than background worker thread.
    ''' </summary>
    ''' <param name="flag">True - progress bar visible, False- progress bar not visible</param>
    Private Delegate Sub SetBoolDelegate(ByVal flag As Boolean)
    ''' <summary>
    ''' Show or hide a progressbar
    ''' </summary>
    ''' <param name="flag">True - progress bar visible, False- progress bar not visible</param>
    ''' <remarks>Delegate used if necessary.</remarks>
    Private Sub SetProgressBarVisibility(ByVal flag As Boolean)
        'check to see if called from main thread (if invokerequired=false, then yes)
        If Not ProgressBar1.InvokeRequired Then
            'setyp with no worries
            ProgressBar1.Visible = flag
        Else
            'setup a delegate and have the main user thread invoke this function (which will have a false invoke required)
            Dim d As New SetBoolDelegate(AddressOf SetProgressBarVisibility)
            ' Re-enters this method on the UI thread; the worker waits until visibility is set.
            Me.Invoke(d, New Object() {flag})
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Incoming messages to be sent to a log file only (not all messages placed in event viewer and same for user dialogs)
    ''' </summary>
    ''' <param name="e">The message</param>
    Private Sub BreezeMessageEventHandler(ByVal sender As Object, ByVal e As MessageEventArgs)

        'If NOT currently logging to a logfile, then set the log function to nothing so it returns immediately
        If WriteLineToLog Is Nothing Then Exit Sub

        'select, tabbing to show significance of messages
        If e.DisplayToUser = UserDisplayLevel.Always Then
            'The message is significant to the user
            WriteLineToLog.Invoke("******" + e.TextAndSeverity.ToUpper)
        ElseIf e.IsSeriousError Then
            'The message is a "serious error", so make it stand out
            WriteLineToLog.Invoke("@@    " + e.TextAndSeverity)
        Else
            'The message is not serious, and does not need to be
            'displayed to the user, so just display it in the log
            WriteLineToLog.Invoke("      " + e.TextAndSeverity)
        End If
    End Sub

    ''' <summary>
    ''' Creates a header for a log file
    ''' </summary>
    ''' <param name="writer">The log file to be written to</param>
    Private Sub WriteLogFileHeader(ByVal writer As StreamWriter, ByVal qualfile As String, ByVal logfile As String)
        ' Five entries, indexes 0 to 4: three product lines, the XML file name and the log file
        ' name.
        Dim lines(4) As String
        Dim maxlength As Integer

        If Not writer Is Nothing Then

            'Writes a banner to the log file
            'Prepare stuff for the "banner".  At this point, stuff is NOT written to the log file.
            Dim msii As New WindowsInstallerInfo(WindowsInstallerInfo.ProductEnum.Breeze)
            If Not msii.IsInstalled Then
                lines(0) = String.Format("{0}: not installed", Application.ProductName)
            Else
                lines(0) = msii.InstalledProductName
            End If

            msii = Nothing
            msii = New WindowsInstallerInfo(WindowsInstallerInfo.ProductEnum.CommonFiles)
            If Not msii.IsInstalled Then
                lines(1) = "Common Files: not installed"
            Else
                lines(1) = msii.InstalledProductName
            End If


            msii = Nothing
            msii = New WindowsInstallerInfo(WindowsInstallerInfo.ProductEnum.Cedar)
            If Not msii.IsInstalled Then
                lines(2) = "CeDAR: not installed"
            Else
                lines(2) = msii.InstalledProductName
            End If

            msii = Nothing
            lines(3) = "XML Qualification File: " & qualfile
            lines(4) = "Log File              : " & logfile

            Dim k As Integer
            For k = 0 To lines.GetUpperBound(0)
                If Not lines(k) Is Nothing Then
                    If lines(k).Length > maxlength Then maxlength = lines(k).Length
                End If
            Next

            'Define the row of stars for the "banner"

            Dim starLine As String = New String("*"c, maxlength + 6)

            'Write out the banner
            writer.WriteLine(starLine)
            For k = 0 To lines.GetUpperBound(0)

                writer.Write("*"c)
                writer.Write("*"c)
                writer.Write(" "c)
                writer.Write(lines(k).PadRight(maxlength))
                writer.Write(" "c)
                writer.Write("*"c)
                writer.WriteLine("*"c)
            Next
            writer.WriteLine(starLine)

            ' Flushed so the header is on disk even if the run ends before the writer is closed.
            writer.Flush()
        End If

    End Sub



    ''' <summary>
    ''' Shell out and open a file
    ''' </summary>
    ''' <param name="filename">The filename for the desired action</param>
    Private Sub ShellOpenFile(ByVal filename As String)
        'Shells out and opens a file
        If (File.Exists(filename)) Then
            ' The control's window handle is passed as the owner of the opened application.
            UtilityMethods.OpenFileWithApp(filename, Me.Handle.ToInt32)
        Else
            MsgBox("File does not exist.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End If
    End Sub


End Class
End Namespace
