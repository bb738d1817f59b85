' Runs the main window, where a task panel chooses which single control is visible in the
' workspace panel. Picking a QFU in the dialog stores it in mSelectedQFU and the user settings.
' UpdateQFURelatedStuff then reads the monitor plan into mMPWrapper, opens a DIWrapper in mDI,
' sets up the QA editors and evaluators, and scans the plan's units to decide which task groups to
' enable. Three data editors load lazily and use their Tag as a "loaded" marker, which each new
' selection clears. Messages raised through the shared MessageRaising event are moved onto the UI
' thread and added to a message window opened with Ctrl+M.
Imports System.IO
Imports Lantarel.Breeze.XmlMonPlan


Namespace Lantarel.Breeze.UI

Public Class Main

#Region " Private consts & vars "
    ''' <summary>
    ''' Shown in the About box after the installed product name, separated from it by a blank line.
    ''' </summary>
    Private Const cIconAttribution As String = "Selected icon(s) from icons8.com. " & _
                                               "Selected icon(s) made by Freepik from www.flaticon.com."

    ''' <summary>
    ''' Stays Nothing until the selection dialog returns a QFU. Every workspace action except list
    ''' management reads it, so those actions assume a selection has already been made.
    ''' </summary>
    Private mSelectedQFU As UserQFU
    ''' <summary>
    ''' Rebuilt on every selection change and passed to the linearity and RATA editors and to the
    ''' conflict and calibration editors. It is set to Nothing first, so a failed open never leaves
    ''' the previous unit's connection in place.
    ''' </summary>
    Private mDI As Common.CedarAxBridge.DIWrapper
    ''' <summary>
    ''' Its RawMP, the parsed monitor plan, is what the editors, the evaluators and the per-unit
    ''' feature scan all work from.
    ''' </summary>
    Private mMPWrapper As Breeze.XmlMonPlan.MonPlanWrapper

    ''' <summary>
    ''' The six QA editors and two evaluators are created once, in the constructor, and kept for the
    ''' form's lifetime. Setup runs again on each selection, and QA_Save collects the QATests of the
    ''' six editors.
    ''' </summary>
    Private mctrlLinearityEditor As Editors.QA.EditorLinearity
    Private mctrlSFTLCheckEditor As Editors.QA.EditorSFTLCheck
    Private mctrlSFTLRefEditor As Editors.QA.EditorSFTLReference
    Private mctrlFFTLCheckEditor As Editors.QA.EditorFFTLCheck
    Private mctrlFFTLBaseEditor As Editors.QA.EditorFFTLBase
    Private mctrlRATAEditor As Editors.QA.EditorRATA
    Private mctrlLoadEvaluator As Editors.QA.EvaluatorLoad
    Private mctrlRangeEvaluator As Editors.QA.EvaluatorRange

    ''' <summary>
    ''' Created up front so that messages arriving before the window is first shown are still
    ''' recorded.
    ''' </summary>
    Private mMsgWindow As New MessageWindow

#End Region          '=== end region ==================================================================================
#Region " Form creation and destruction "

    ''' <summary>
    ''' Subscribes to the shared message event before any editor is built. From then on, every
    ''' message raised through MessageRaising reaches this form's message window.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Common.General.MessageRaising.LantarelMessage, AddressOf LantarelMessageEventHandler

        ' Each editor is added to WorkspacePanel hidden and docked to Fill. Because they are
        ' children of that panel, MakeAllWorkspaceControlsNotVisible hides them along with the
        ' designer's controls, and showing one only needs its Visible set.
        mctrlLinearityEditor = New Editors.QA.EditorLinearity
        WorkspacePanel.Controls.Add(mctrlLinearityEditor)
        mctrlLinearityEditor.Dock = DockStyle.Fill
        mctrlLinearityEditor.Visible = False

        mctrlSFTLCheckEditor = New Editors.QA.EditorSFTLCheck
        WorkspacePanel.Controls.Add(mctrlSFTLCheckEditor)
        mctrlSFTLCheckEditor.Dock = DockStyle.Fill
        mctrlSFTLCheckEditor.Visible = False

        mctrlSFTLRefEditor = New Editors.QA.EditorSFTLReference
        WorkspacePanel.Controls.Add(mctrlSFTLRefEditor)
        mctrlSFTLRefEditor.Dock = DockStyle.Fill
        mctrlSFTLRefEditor.Visible = False

        mctrlFFTLCheckEditor = New Editors.QA.EditorFFTLCheck
        WorkspacePanel.Controls.Add(mctrlFFTLCheckEditor)
        mctrlFFTLCheckEditor.Dock = DockStyle.Fill
        mctrlFFTLCheckEditor.Visible = False

        mctrlFFTLBaseEditor = New Editors.QA.EditorFFTLBase
        WorkspacePanel.Controls.Add(mctrlFFTLBaseEditor)
        mctrlFFTLBaseEditor.Dock = DockStyle.Fill
        mctrlFFTLBaseEditor.Visible = False

        mctrlRATAEditor = New Editors.QA.EditorRATA
        WorkspacePanel.Controls.Add(mctrlRATAEditor)
        mctrlRATAEditor.Dock = DockStyle.Fill
        mctrlRATAEditor.Visible = False

        mctrlLoadEvaluator = New Editors.QA.EvaluatorLoad
        WorkspacePanel.Controls.Add(mctrlLoadEvaluator)
        mctrlLoadEvaluator.Dock = DockStyle.Fill
        mctrlLoadEvaluator.Visible = False

        mctrlRangeEvaluator = New Editors.QA.EvaluatorRange
        WorkspacePanel.Controls.Add(mctrlRangeEvaluator)
        mctrlRangeEvaluator.Dock = DockStyle.Fill
        mctrlRangeEvaluator.Visible = False
    End Sub

#End Region         '=== end region ==================================================================================
    ' --------------------------------------------------------------------------
#Region " Form and control event handlers "

    ''' <summary>
    ''' Shown is handled only through this flag, so the QFU prompt runs at most once per form
    ''' instance.
    ''' </summary>
    Private mHasDoneFirstShown As Boolean
    ''' <summary>
    ''' Asks for a QFU as soon as the window first appears, so the task panel can be enabled before
    ''' the user starts working.
    ''' </summary>
    Private Sub Main_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If Not mHasDoneFirstShown Then
            BreezeTaskPanel1.AskUserToSelectQFU()
            mHasDoneFirstShown = True
        End If
    End Sub

    ''' <summary>
    ''' Starts the workspace blank and clears both title lines. Because mSelectedQFU is still
    ''' Nothing here, UpdateTitles sets the caption to the bare product name.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call MakeAllWorkspaceControlsNotVisible()
        TitlePanel1.Text = Nothing
        TitlePanel1.Text2 = Nothing
        Call UpdateTitles()
    End Sub


    ''' <summary>
    ''' Central dispatcher for the task panel. Each branch hides every workspace control and then
    ''' shows one. The title changes only when e.Text is non-empty, so an item with no text keeps
    ''' the previous title.
    ''' </summary>
    Private Sub BreezeTaskPanel1_ItemClick(ByVal sender As Object, ByVal e As Breeze.UI.BreezeTaskPanelActionEventArgs) Handles BreezeTaskPanel1.ItemClick
        ' While the hourly-data editor is visible, leaving it first offers to save. If the user
        ' cancels that save, the click is ignored entirely and the editor stays on screen.
        If ConflictEditor1.Visible Then
            Dim saveCancelled As Boolean = False
            ConflictEditor1.SaveAllEdits(True, saveCancelled)
            If saveCancelled Then
                Exit Sub
            End If
        End If
        Select Case e.Action
            Case BreezeTaskPanelAction.QFU_ManageList
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                ConfigureQFU1.Dock = DockStyle.Fill
                ConfigureQFU1.Visible = True
                Call ConfigureQFU1.Setup()

            ' The workspace is reset and data reloaded only after a confirmed selection. If the
            ' dialog is cancelled, the current page and loaded data stay as they were.
            Case BreezeTaskPanelAction.QFU_SelectQFU
                If GetQFUFromUser() Then
                    Call MakeAllWorkspaceControlsNotVisible()
                    TitlePanel1.Text = Nothing
                    UpdateQFURelatedStuff()
                End If

            Case BreezeTaskPanelAction.MP_View
                Call MakeAllWorkspaceControlsNotVisible()
                ' The workspace is already hidden at this point, so a missing path or file shows
                ' only the message and leaves the area blank.
                Dim monPlanFile As String = mSelectedQFU.MonPlanFileToUse
                If String.IsNullOrEmpty(monPlanFile) OrElse Not File.Exists(monPlanFile) Then
                    MsgBox(String.Format("Can't find monitor plan '{0}'.", monPlanFile), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                    Exit Sub
                End If
                TitlePanel1.Text = "Monitoring Plan: " & monPlanFile
                ' Called without allowEditing, so the grid opens read-only.
                DisplayXMLInGrid(monPlanFile)

            Case BreezeTaskPanelAction.MP_UpdateQualificationPercentages
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                QualificationPercentUpdateUI1.Dock = DockStyle.Fill
                QualificationPercentUpdateUI1.Visible = True
                Call QualificationPercentUpdateUI1.Setup(mSelectedQFU)

            Case BreezeTaskPanelAction.MP_EvaluateUnitLoad
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                ' The evaluators were given their data in UpdateQFURelatedStuff, so this branch,
                ' like MP_EvaluateSpans, only makes the evaluator visible.
                mctrlLoadEvaluator.Visible = True

            Case BreezeTaskPanelAction.MP_EvaluateSpans
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                mctrlRangeEvaluator.Visible = True

            Case BreezeTaskPanelAction.TTTT_AnnualOutput
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                SubpartTTTTUnitsEditor.Dock = DockStyle.Fill
                SubpartTTTTUnitsEditor.Visible = True
                ' Made visible before loading. If the load fails, UpdateSubpartTTTTUnitsEditor
                ' hides it again.
                Call UpdateSubpartTTTTUnitsEditor()


            Case BreezeTaskPanelAction.Em_HourlyData
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                ConflictEditor1.Dock = DockStyle.Fill
                ConflictEditor1.Visible = True
                ' Data is loaded once per selection, so coming back to this page reuses the loaded
                ' data and any unsaved edits. On failure Tag stays Nothing and the next click
                ' tries again. UpdateQFURelatedStuff clears Tag so a new selection reloads.
                If ConflictEditor1.Tag Is Nothing Then
                    If ConflictEditor1.LoadData(mDI, mSelectedQFU.FirstDateInQuarter, mMPWrapper.RawMP, mSelectedQFU.UnitID, mSelectedQFU.UnitFolder, mSelectedQFU.LKAnalyzerUsagePeriods, mSelectedQFU.DataImportOverridePeriods) Then
                        ConflictEditor1.Tag = "Loaded"
                    Else
                        MsgBox("An error occurred while loading data.", MsgBoxStyle.Critical, My.Application.Info.ProductName)
                        ConflictEditor1.Visible = False
                    End If
                End If

            Case BreezeTaskPanelAction.Em_Cals
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                CalibrationDataEditor1.Dock = DockStyle.Fill
                CalibrationDataEditor1.Visible = True
                ' Same lazy-load pattern as the hourly-data editor, but no UnitID is passed to
                ' this LoadData.
                If CalibrationDataEditor1.Tag Is Nothing Then
                    If CalibrationDataEditor1.LoadData(mDI, mSelectedQFU.FirstDateInQuarter, mMPWrapper.RawMP, mSelectedQFU.UnitFolder, mSelectedQFU.LKAnalyzerUsagePeriods, mSelectedQFU.DataImportOverridePeriods) Then
                        CalibrationDataEditor1.Tag = "Loaded"
                    Else
                        MsgBox("An error occurred while loading calibrations.", MsgBoxStyle.Critical, My.Application.Info.ProductName)
                        CalibrationDataEditor1.Visible = False
                    End If
                End If

            Case BreezeTaskPanelAction.Em_Generate
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                EmissionsGeneratorUI1.Dock = DockStyle.Fill
                EmissionsGeneratorUI1.Visible = True
                Call EmissionsGeneratorUI1.Setup(mSelectedQFU)

            Case BreezeTaskPanelAction.QA_Save
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                ' Gathers tests from the six editors only, leaving out the two evaluators, in a
                ' fixed order: linearity, SFTL check, SFTL reference, FFTL check, FFTL base, RATA.
                ' Unlike the other branches, SetUp runs before the control is made visible.
                Dim allTests As New List(Of Breeze.XmlQACert.TestSummaryData)
                allTests.AddRange(mctrlLinearityEditor.QATests)
                allTests.AddRange(mctrlSFTLCheckEditor.QATests)
                allTests.AddRange(mctrlSFTLRefEditor.QATests)
                allTests.AddRange(mctrlFFTLCheckEditor.QATests)
                allTests.AddRange(mctrlFFTLBaseEditor.QATests)
                allTests.AddRange(mctrlRATAEditor.QATests)
                QaGeneratorUI1.Dock = DockStyle.Fill
                QaGeneratorUI1.SetUp(mSelectedQFU, allTests, Nothing, Nothing)
                QaGeneratorUI1.Visible = True

            Case BreezeTaskPanelAction.QA_Linearity
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                ' Every QA page rebuilds its options on each click, so the editor always gets the
                ' current QFU's folders and plan file.
                Dim options As Breeze.EmissionsMain.InputOptions = GetQACertEmissionOptions()
                Call mctrlLinearityEditor.ChangeEmissionInputs(options)
                mctrlLinearityEditor.Visible = True

            Case BreezeTaskPanelAction.QA_SFTLCheck
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                Dim options As Breeze.EmissionsMain.InputOptions = GetQACertEmissionOptions()
                ' Some editors feed others at the moment a page opens. The SFTL check gets the
                ' reference editor's current tests, the SFTL reference gets the RATA tests, and
                ' the FFTL check gets the baseline tests. Tests must therefore be entered upstream
                ' before the dependent page is opened.
                Call mctrlSFTLCheckEditor.ChangeEmissionInputs(options, mctrlSFTLRefEditor.QATests)
                mctrlSFTLCheckEditor.Visible = True

            Case BreezeTaskPanelAction.QA_SFTLReference
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                Dim options As Breeze.EmissionsMain.InputOptions = GetQACertEmissionOptions()
                Call mctrlSFTLRefEditor.ChangeEmissionInputs(options, mctrlRATAEditor.QATests)
                mctrlSFTLRefEditor.Visible = True

            Case BreezeTaskPanelAction.QA_FFTLCheck
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                Dim options As Breeze.EmissionsMain.InputOptions = GetQACertEmissionOptions()
                Call mctrlFFTLCheckEditor.ChangeEmissionInputs(options, mctrlFFTLBaseEditor.QATests)
                mctrlFFTLCheckEditor.Visible = True

            Case BreezeTaskPanelAction.QA_FFTLBaseline
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                Dim options As Breeze.EmissionsMain.InputOptions = GetQACertEmissionOptions()
                Call mctrlFFTLBaseEditor.ChangeEmissionInputs(options)
                mctrlFFTLBaseEditor.Visible = True

            Case BreezeTaskPanelAction.QA_RATA
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                Dim options As Breeze.EmissionsMain.InputOptions = GetQACertEmissionOptions()
                Call mctrlRATAEditor.ChangeEmissionInputs(options)
                mctrlRATAEditor.Visible = True

            Case BreezeTaskPanelAction.MATSCompliance_Generate
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                MatsComplianceGeneratorUI1.Dock = DockStyle.Fill
                MatsComplianceGeneratorUI1.Visible = True
                Call MatsComplianceGeneratorUI1.Setup(mSelectedQFU)


            ' Any action without its own branch lands here and shows only the not-implemented
            ' label.
            Case Else
                Call MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(e.Text) Then
                    TitlePanel1.Text = e.Text
                End If
                lblNotImplemented.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Only direct children of WorkspacePanel are hidden. That covers the designer's controls and
    ''' the eight editors added in the constructor.
    ''' </summary>
    Private Sub MakeAllWorkspaceControlsNotVisible()
        For Each c As Control In WorkspacePanel.Controls
            c.Visible = False
        Next
    End Sub

#End Region         '=== end region ==================================================================================
    ' --------------------------------------------------------------------------
#Region " UnitQFU and other unit component stuff "

    ''' <summary>
    ''' Returns True only when the dialog ends with a result other than Cancel or Retry. A missing
    ''' setting, a missing facility file, Cancel and Retry all return False, and offering list
    ''' management is the only other effect.
    ''' </summary>
    Private Function GetQFUFromUser() As Boolean
        ' If settings values are not defined, ask the user. Otherwise, check that settings point to a 
        ' configuration file that exists. This takes care of the effect of the manage->clear all.

        If String.IsNullOrEmpty(My.Settings.FacilityFile) Then
            ' An empty FacilityFile setting means nothing has been configured. Yes opens list
            ' management, but the call still returns False, so the user must select again
            ' afterwards.
            If MsgBox("No facility and unit information has been configured." & vbCrLf & vbCrLf & _
                      "Would you like to do this now?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, My.Application.Info.ProductName) = MsgBoxResult.Yes Then
                BreezeTaskPanel1.ManageQFUList()
            End If
            Return False
        ElseIf Not File.Exists(My.Settings.FacilityFile) Then
            If MsgBox(String.Format("Can't find the facility configuration file '{0}'." & vbCrLf & vbCrLf & _
                                    "Would you like to configure this now?", My.Settings.FacilityFile), _
                      MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, My.Application.Info.ProductName) = MsgBoxResult.Yes Then
                BreezeTaskPanel1.ManageQFUList()
            End If
            Return False
        End If

        ' The wait cursor covers building the dialog and pre-filling it, and is reset before the
        ' modal dialog appears.
        Cursor = Cursors.WaitCursor
        Using dlg As New SelectQFUDialog
        ' The first time, the dialog is pre-filled from saved settings. Later it is pre-filled
        ' from the current selection, so reopening the dialog starts on the unit already loaded.
        If mSelectedQFU Is Nothing Then
            Call dlg.SetQFU(My.Settings.SelectedQuarter, _
                            My.Settings.SelectedORIS, _
                            My.Settings.SelectedUnit)
        Else
            Call dlg.SetQFU(mSelectedQFU.FirstDateInQuarter, mSelectedQFU.ORIS, mSelectedQFU.UnitID)
        End If
        Cursor = Cursors.Default
        Dim dlgResp As DialogResult = dlg.ShowDialog()
        If dlgResp = Windows.Forms.DialogResult.Cancel Then
            Return False
        ElseIf dlgResp = Windows.Forms.DialogResult.Retry Then
            ' Retry is used by the dialog as a request to manage the QFU list rather than to
            ' choose one.
            BreezeTaskPanel1.ManageQFUList()
            Return False
        Else
            ' If the dialog closes without Cancel or Retry but SelectedQFU is Nothing, the
            ' function still returns True with mSelectedQFU Nothing. UpdateQFURelatedStuff then
            ' enables only the QFU group.
            mSelectedQFU = dlg.SelectedQFU
            If mSelectedQFU IsNot Nothing Then
                ' Save in user settings.
                My.Settings.SelectedQuarter = mSelectedQFU.FirstDateInQuarter
                My.Settings.SelectedORIS = mSelectedQFU.ORIS
                My.Settings.SelectedUnit = mSelectedQFU.UnitID
            End If
            Return True
        End If
        End Using
    End Function

    ''' <summary>
    ''' Runs a chain of stages guarded by ok: read the plan, open data access, then set up the
    ''' editors and compute the feature flags. A failure at any stage shows a coded message and
    ''' leaves only the QFU group enabled.
    ''' </summary>
    Public Sub UpdateQFURelatedStuff()
        Dim ok As Boolean
        Dim enableQuals As Boolean
        Dim enableIsLME As Boolean
        Dim enableUsesFlow As Boolean
        Dim enableUsesLoad As Boolean
        Dim enableReportsMATS As Boolean
        Dim enableAppE As Boolean
        Dim showTTTTUnits As Boolean
        '=========================================
        Try
            Cursor = Cursors.WaitCursor
            ok = mSelectedQFU IsNot Nothing
            Call UpdateTitles()
            ' Dropping the old data objects and load markers before loading means a failed load
            ' never leaves the previous selection's data in use. The next hourly-data or
            ' calibration click reloads.
            mDI = Nothing
            mMPWrapper = Nothing
            ConflictEditor1.Tag = Nothing
            CalibrationDataEditor1.Tag = Nothing

            If ok Then
                ' Open the monitor plan.
                mMPWrapper = New Breeze.XmlMonPlan.MonPlanWrapper
                ' ReadFromFile reports failure through its return value. A False result stops the
                ' later stages without raising an exception.
                ok = ok And mMPWrapper.ReadFromFile(mSelectedQFU.MonPlanFileToUse)
                If Not ok Then
                    MsgBox(String.Format("Can't load monitor plan '{0}'. [BUI-0018]", mSelectedQFU.MonPlanFileToUse), MsgBoxStyle.Critical, My.Application.Info.ProductName)
                End If
            End If

            If ok Then
                ' Open CeDAR data access.
                If mSelectedQFU.AccessDBFileDefined Then
                    mDI = New Common.CedarAxBridge.DIWrapper(mSelectedQFU.ConfigDB,
                                                          mSelectedQFU.DataDB,
                                                          mSelectedQFU.UserDB,
                                                          My.Application.Info.ProductName)
                Else
                    mDI = New Common.CedarAxBridge.DIWrapper(mSelectedQFU.SQLSiteID, "",
                                                             mSelectedQFU.SQLConfigConnection,
                                                             mSelectedQFU.SQLDataConnection,
                                                             mSelectedQFU.SQLShortTermDataConnection,
                                                             "",
                                                             My.Application.Info.ProductName)
                End If
                ' Failure to open data access is detected through SetupIsOK rather than through an
                ' exception.
                ok = ok And mDI.SetupIsOK
                If Not ok Then
                    MsgBox(String.Format("Can't load CeDAR. [BUI-0019]"), MsgBoxStyle.Critical, My.Application.Info.ProductName)
                End If
            End If

            If ok Then
                ' Load initial QA controls
                ' Each control is responsible for handling removing of any previously loaded data.

                ' Load initial QA editors
                Dim options As Breeze.EmissionsMain.InputOptions = GetQACertEmissionOptions()
                ' All editors share one options instance. The SFTL check, SFTL reference and FFTL
                ' check editors get Nothing for their related tests here; those tests arrive when
                ' their pages are opened.
                Call mctrlLinearityEditor.Setup(mDI, mMPWrapper.RawMP, options)
                Call mctrlSFTLCheckEditor.Setup(mMPWrapper.RawMP, options, Nothing)
                Call mctrlSFTLRefEditor.Setup(mMPWrapper.RawMP, options, Nothing)
                Call mctrlFFTLCheckEditor.Setup(mMPWrapper.RawMP, options, Nothing)
                Call mctrlFFTLBaseEditor.Setup(mMPWrapper.RawMP, options)
                Call mctrlRATAEditor.SetUp(mDI, mMPWrapper.RawMP, options)

                ' Load initial QA evaluators
                Call mctrlLoadEvaluator.Setup(mMPWrapper.RawMP, mSelectedQFU.UnitID, mSelectedQFU.FirstDateInQuarter, mSelectedQFU.OfficialDataFolder, mSelectedQFU.CandidatesFolder)
                Call mctrlRangeEvaluator.Setup(mMPWrapper.RawMP, mSelectedQFU.FirstDateInQuarter, mSelectedQFU.OfficialDataFolder)

                ' Most flags start False and are ORed, so one matching unit turns them on.
                ' enableAppE starts True and is ANDed, so it stays on only if every unit defines
                ' the method. Example: with two units where only one defines NOxRate_AE, it ends
                ' False. With no units it stays True and the rest stay False.
                enableQuals = False
                enableIsLME = False
                enableUsesFlow = False
                enableUsesLoad = False
                enableReportsMATS = False
                enableAppE = True
                showTTTTUnits = False

                ' Figure out from the MP what we'll enable.
                For Each unit As IUnitStackPipe In mMPWrapper.RawMP.UnitsStacksPipes_

                    ' Uses Flow.
                    enableUsesFlow = enableUsesFlow OrElse unit.DoesMonSystemTypeUseComponentType_(mSelectedQFU.FirstDateInQuarter, SystemTypeCodeType.FLOW, MonSysFilter.None, ComponentTypeCodeType.FLOW, Nothing)

                    ' Uses Appendix E.
                    enableAppE = enableAppE AndAlso unit.IsMonMethodDefined_(MonMethodCategory.NOxRate_AE, mSelectedQFU.FirstDateInQuarter, Common.General.CalendarRoutines.GetLastDateTimeInQuarter(mSelectedQFU.FirstDateInQuarter))
                    ' Reports MATS
                    enableReportsMATS = enableReportsMATS OrElse unit.IsMonMethodDefined_(MonMethodCategory.MATS_Any, mSelectedQFU.FirstDateInQuarter, Common.General.CalendarRoutines.GetLastDateTimeInQuarter(mSelectedQFU.FirstDateInQuarter))

                    ' Can update qualifications.
                    For Each monQual As MonitoringQualificationData In unit.MonitoringQualificationData
                        ' Turns on if any qualification on any unit is LMEQA, LMETEST or CONVERT.
                        enableQuals = enableQuals OrElse monQual.QualificationTypeCode = QualTypeCodeType.LMEQA OrElse monQual.QualificationTypeCode = QualTypeCodeType.LMETEST OrElse monQual.QualificationTypeCode = QualTypeCodeType.CONVERT
                    Next

                    ' Use load data.
                    enableUsesLoad = enableUsesLoad OrElse unit.FindMonitorLoad_(Common.General.CalendarRoutines.GetLastDateTimeInQuarter(mSelectedQFU.FirstDateInQuarter)) IsNot Nothing

                Next unit

                ' Show TTTT units
                showTTTTUnits = mSelectedQFU.SubpartTTTTVisible

                ' Reset Subpart TTTT data
                SubpartTTTTUnitsEditor.Tag = Nothing

                ' Cleanup
                SubpartTTTTUnitsEditor.ResetDisplayedData()

                ' Now enable the workspaces.
                BreezeTaskPanel1.IsLME = enableIsLME
                ' The flags are assigned before EnableAllGroups so the panel can apply them while
                ' enabling its groups.
                BreezeTaskPanel1.IsAppE = enableAppE
                BreezeTaskPanel1.UsesFlowMonitor = enableUsesFlow
                BreezeTaskPanel1.CanUpdateQualifications = enableQuals
                BreezeTaskPanel1.UsesLoad = enableUsesLoad
                BreezeTaskPanel1.ReportsMATS = enableReportsMATS
                BreezeTaskPanel1.ReportsTTTT = showTTTTUnits
                BreezeTaskPanel1.EnableAllGroups()

            Else
                BreezeTaskPanel1.EnableOnlyQFUGroup()
            End If
        Catch ex As Exception
            ' Any exception from the stages shows its message and restricts the panel. Finally
            ' restores the cursor on every path.
            MsgBox("Can't load required data. [BUI-0020] " & ex.Message, MsgBoxStyle.Critical, My.Application.Info.ProductName)
            ok = False
            BreezeTaskPanel1.EnableOnlyQFUGroup()
        Finally
            Cursor = Cursors.Default
        End Try
        '=========================================
        If ok Then
            Try
                Cursor = Cursors.WaitCursor


            Finally
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads Subpart TTTT data at most once per selection, marking success in Tag. A failed load
    ''' hides the editor and leaves Tag Nothing so the next attempt retries.
    ''' </summary>
    Private Sub UpdateSubpartTTTTUnitsEditor()
        If SubpartTTTTUnitsEditor.Tag Is Nothing Then
            If SubpartTTTTUnitsEditor.LoadData(mSelectedQFU, mMPWrapper.RawMP) Then
                SubpartTTTTUnitsEditor.Tag = "Loaded"
            Else
                MsgBox("An error occurred while loading Subpart TTTT data.", MsgBoxStyle.Critical, My.Application.Info.ProductName)
                SubpartTTTTUnitsEditor.Visible = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds a fresh InputOptions from the selected QFU for each caller, so no two editors share a
    ''' later-modified instance.
    ''' </summary>
    Private Function GetQACertEmissionOptions() As Breeze.EmissionsMain.InputOptions
        Dim options As New Breeze.EmissionsMain.InputOptions
        options.ORIS = mSelectedQFU.ORIS
        options.FirstDateInQuarter = mSelectedQFU.FirstDateInQuarter
        options.UnitID = mSelectedQFU.UnitID

        ' Called before MonPlanFileToUse is read, so the options carry whatever file this call
        ' settles on rather than an earlier value.
        mSelectedQFU.FindMonPlanFileToUse()
        options.MonPlanFileToLoad = mSelectedQFU.MonPlanFileToUse

        options.BreezeUnitFolder = mSelectedQFU.UnitFolder
        options.BreezeWorkingFolder = mSelectedQFU.WorkFolder
        options.BreezeCandidateEDRsFolder = mSelectedQFU.CandidatesFolder
        options.BreezeOfficialDataFolder = mSelectedQFU.OfficialDataFolder

        options.CedarConfigDB = mSelectedQFU.ConfigDB
        options.CedarDataDB = mSelectedQFU.DataDB
        options.CedarUserDB = mSelectedQFU.UserDB

        options.SQLSiteID = mSelectedQFU.SQLSiteID
        options.SQLConfigConnection = mSelectedQFU.SQLConfigConnection
        options.SQLDataConnection = mSelectedQFU.SQLDataConnection
        options.SQLShortTermDataConnection = mSelectedQFU.SQLShortTermDataConnection

        ' TryCast gives Nothing instead of throwing when the QFU's period collections are not of
        ' exactly these List types.
        options.LKAnalyzerUsagePeriods = TryCast(mSelectedQFU.LKAnalyzerUsagePeriods, List(Of Breeze.General.ILKAnalyzerUsagePeriod))
        options.DataImportOverridePeriods = TryCast(mSelectedQFU.DataImportOverridePeriods, List(Of Breeze.General.IDataImportOverridePeriod))

        ' Output file, log, plan and QA objects are left empty, so the options carry only
        ' identity, folders and connection details.
        options.EmissionsFile = ""
        options.LogFile = ""
        options.MonPlan = Nothing
        options.QAData = Nothing
        options.RoundOpTimesToQuarterHour = False
        options.StopForErrors = False
        options.SubmissionComment = ""

        Return options
    End Function

    ''' <summary>
    ''' Example: facility "Plant", UnitID "1" (not a stack or pipe ID) and a quarter numbered 3 give
    ''' "Product - Plant - Unit 1 - &lt;year&gt; qtr 3". A stack or pipe ID appears without the
    ''' "Unit " prefix.
    ''' </summary>
    Private Sub UpdateTitles()
        If mSelectedQFU Is Nothing Then
            Me.Text = My.Application.Info.ProductName
        Else
            Dim unitFacilityDescription As String
            Dim uidDescription As String = mSelectedQFU.UnitID
            If Not Breeze.General.UnitStackPipeIDFunctions.IsStackOrPipeID(mSelectedQFU.UnitID) Then
                uidDescription = "Unit " & uidDescription
            End If
            unitFacilityDescription = String.Format("{0} - {1} - {2} qtr {3}",
                                                    mSelectedQFU.FacilityName,
                                                    uidDescription,
                                                    mSelectedQFU.FirstDateInQuarter.Year,
                                                    Common.General.CalendarRoutines.GetQuarterNumber(mSelectedQFU.FirstDateInQuarter))
            Me.Text = String.Format("{0} - {1}",
                                    My.Application.Info.ProductName,
                                    unitFacilityDescription)
        End If
    End Sub

    ''' <summary>
    ''' The grid is cleared and its add, edit and remove permissions set before loading, so old
    ''' contents never remain. A missing file shows an empty grid. If reading fails, the message
    ''' appears and the grid is not made visible.
    ''' </summary>
    Private Sub DisplayXMLInGrid(ByVal filename As String, Optional ByVal allowEditing As Boolean = False)

        XmlGridEditor1.Clear()
        XmlGridEditor1.AllowAdd = allowEditing
        XmlGridEditor1.AllowEdit = allowEditing
        XmlGridEditor1.AllowRemove = allowEditing

        Try
            If File.Exists(filename) Then
                XmlGridEditor1.ReadXml(filename, XmlReadMode.InferSchema, Nothing, False)
                XmlGridEditor1.Expand()
            End If
            XmlGridEditor1.Dock = DockStyle.Fill
            XmlGridEditor1.Visible = True
        Catch ex As Exception
            MsgBox("Can't load XML. " & ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' When called off the UI thread, RaiseMsg calls itself again on the UI thread through the
    ''' synchronous Invoke. The caller therefore waits until the entry has been added.
    ''' </summary>
    Private Delegate Sub RaiseMsgCallback1(ByVal msg As String)
    Public Sub RaiseMsg(ByVal msg As String)
        If Me.InvokeRequired Then
            Dim d As New RaiseMsgCallback1(AddressOf RaiseMsg)
            Me.Invoke(d, New Object() {msg})
        Else
            If mMsgWindow IsNot Nothing Then
                Call mMsgWindow.AddEntry(msg)
            End If
        End If
    End Sub

    Private Delegate Sub RaiseMsgCallback2(ByVal msg As String, ByVal textColor As Color)
    ''' <summary>
    ''' Colored version with the same thread handling. Both values are packed into the Invoke
    ''' argument array in the delegate's parameter order.
    ''' </summary>
    Public Sub RaiseMsg(ByVal msg As String, ByVal textColor As Color)
        If Me.InvokeRequired Then
            Dim d As New RaiseMsgCallback2(AddressOf RaiseMsg)
            Me.Invoke(d, New Object() {msg, textColor})
        Else
            If mMsgWindow IsNot Nothing Then
                Call mMsgWindow.AddEntry(msg, textColor)
            End If
        End If
    End Sub

    Public Sub ClearMsgWindow()
        If mMsgWindow IsNot Nothing Then
            Call mMsgWindow.ClearMessages()
        End If
    End Sub

    Public Sub ShowMsgWindow()
        If mMsgWindow IsNot Nothing Then
            Call mMsgWindow.Show()
            mMsgWindow.BringToFront()
        End If
    End Sub

    Private Sub LantarelMessageEventHandler(ByVal sender As Object, ByVal e As Common.General.MessageEventArgs)
        With e
            ' Any severity whose value is at or below Error is shown in red. Higher values use the
            ' window's default color.
            If .Severity <= SeverityLevel.Error Then
                RaiseMsg(.TextAndSeverity, Color.Red)
            Else
                RaiseMsg(.TextAndSeverity)
            End If
        End With
    End Sub

    Private Sub Main_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only the exact Ctrl+M combination opens the message window. Alt or Shift held with it is
        ' ignored, and the key is marked handled.
        If e.KeyCode = Keys.M AndAlso e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then
            e.Handled = True
            ShowMsgWindow()
        End If
    End Sub


    '------------------------------------------------------------------------------------


    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        ' Reports the installed product name, not the assembly's own product name that the message
        ' box title uses.
        Dim sysInfo As New Common.General.WindowsInstallerInfo(Common.General.WindowsInstallerInfo.ProductEnum.Breeze)
        MsgBox(String.Format("{0}{1}{1}{2}",
                             sysInfo.InstalledProductName, vbCrLf,
                             cIconAttribution), MsgBoxStyle.Information, My.Application.Info.ProductName)
    End Sub


    Private Sub LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LoadEmissionsDataFromXMLIntoCedarToolStripMenuItem.Click
        Try
            ' The companion tool is expected next to this executable. Any failure to start it is
            ' shown as a message rather than thrown.
            Process.Start(IO.Path.Combine(My.Application.Info.DirectoryPath, "Lantarel.Breeze.UI.Tools.XMLToCedarLoader.exe"))
        Catch ex As Exception
            MsgBox(String.Format("Can't launch application. {0}", ex.Message), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End Try
    End Sub

    Private Sub ViewXMLFileInTreeGridToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ViewXMLFileInTreeGridToolStripMenuItem.Click
        ' Opens in the candidates folder when a QFU is selected and that folder exists. Otherwise
        ' the dialog keeps its previous initial directory.
        If mSelectedQFU IsNot Nothing AndAlso Directory.Exists(mSelectedQFU.CandidatesFolder) Then
            OpenXMLFileDialog.InitialDirectory = mSelectedQFU.CandidatesFolder
        End If
        If OpenXMLFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim xmlFile As String = OpenXMLFileDialog.FileName
            Try
                ' Starts a second instance of this same executable with the chosen file as its
                ' argument. The quotes keep a path containing spaces as a single argument.
                Process.Start(IO.Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & ".exe"), """" & xmlFile & """")
            Catch ex As Exception
                MsgBox(String.Format("Can't launch application. {0}", ex.Message), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            End Try
        End If
    End Sub


    ' ------------------------------------------------------
    Private Sub Main_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Runs on every visibility change, not only the first, so the splash screen is hidden
        ' however the window becomes visible.
        SplashScreenFunctions.HideSplashScreen()
    End Sub

    Private Sub SubpartTTTTUnitsEditor_SaveConfigChanges(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SubpartTTTTUnitsEditor.SaveConfigChanges
        ' Saves only the Subpart TTTT unit settings of the selected QFU when the editor signals a
        ' configuration change.
        ConfigUpdateMethods.SaveConfigChanges(mSelectedQFU, ConfigUpdateMethods.ConfigSaveOptions.SubpartTTTTUnits)
    End Sub


End Class
End Namespace
