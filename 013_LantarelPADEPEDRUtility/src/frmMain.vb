' Builds a quarterly PADEP report file for one unit from the selected data system, quarter and
' year, and writes it to the path in txtFile. Load and mnuDAHS_Click both create the
' string-server, DI and LTS wrappers, read the PADEP configuration, and fill the unit combo from
' it; any failure disables the report controls. CreateRecords first imports every input: settings,
' hourly DPAs, linearity tests, excess opacity, and the comments held by the shared
' linearity-comments form. It then runs each AddRecords_ function, which checks its inputs and
' appends records to one PADEPRecords collection. Each of them reports problems through
' MessageRaising and returns False, but still adds every record it can. Changing unit, quarter or
' year discards the entered comments and regenerates the default file name.
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge
Imports PADEPConfigDefs

Public Class frmMain
    ''' <summary>
    ''' Combo entry that pairs a unit number with its display name; ToString returns the name so the
    ''' combo shows it, while ReportedUnitNumber reads the number back out of SelectedItem.
    ''' </summary>
    Private Class UnitComboItem
        Friend UnitNumber As Integer
        Friend UnitName As String

        Friend Sub New(ByVal number As Integer, ByVal name As String)
            UnitNumber = number
            UnitName = name
        End Sub

        Public Overrides Function ToString() As String
            Return Me.UnitName
        End Function
    End Class

    ''' <summary>
    ''' Receives every message raised through MessageRaising for as long as the form is open, and is
    ''' shown on demand from the Messages menu.
    ''' </summary>
    Private mMsgs As MessageWindow

    ''' <summary>
    ''' Replaced as a pair with mLU whenever a new data system is chosen; its SelectedDahs_
    ''' connection values are what mLU is set up with.
    ''' </summary>
    Private mDI As DIWrapper
    Private mLU As LTSMainWrapper
    Private mSS As StringServerWrapper
    ''' <summary>
    ''' Re-read after each successful wrapper setup; every unit, emission and linearity lookup in
    ''' the report goes through it.
    ''' </summary>
    Private mPADEPConfig As CeDARPADEPConfiguration
    ''' <summary>
    ''' One instance lives as long as the form, so comments typed into it survive between openings
    ''' and are read by CreateRecords; every change of unit, period or data system clears it.
    ''' </summary>
    Private mfrmLinearityComments As frmLinearityComments

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        mMsgs = New MessageWindow()
        ' LantarelMessage is a shared event, so the message window stays subscribed until
        ' FormClosing removes the handler.
        AddHandler MessageRaising.LantarelMessage, AddressOf mMsgs.AddCalranexEventMessage
        ' Must exist before the quarter and year selections below, because setting SelectedIndex
        ' fires the change handlers, which call ClearComments on this form.
        mfrmLinearityComments = New frmLinearityComments()

        Me.cmbUnit.Items.Clear()

        ' The default selection is the most recently completed quarter. For a date in Q3,
        ' qtrSelect is 3, so the quarter index is 1 ("Q2") and the year index is 0 (current year).
        Dim dat As DateTime = DateTime.Now
        Dim qtrSelect As Integer = CalendarRoutines.GetQuarterNumber(dat)
        Dim yearSelect As Integer = dat.Year

        Me.cmbQuarter.Items.Add("Q1")
        Me.cmbQuarter.Items.Add("Q2")
        Me.cmbQuarter.Items.Add("Q3")
        Me.cmbQuarter.Items.Add("Q4")
        ' Years are listed newest first, so index 0 is the current year and index 1 the previous
        ' one.
        Me.cmbYear.Items.Add(yearSelect.ToString())
        Me.cmbYear.Items.Add((yearSelect - 1).ToString())
        Me.cmbYear.Items.Add((yearSelect - 2).ToString())

        ' In Q1 the previous quarter lies in the prior year, so "Q4" (index 3) is paired with year
        ' index 1.
        If (qtrSelect = 1) Then
            Me.cmbQuarter.SelectedIndex = 3
            Me.cmbYear.SelectedIndex = 1
        Else
            Me.cmbQuarter.SelectedIndex = qtrSelect - 2
            Me.cmbYear.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Clears the combo first, so a repeated call after a data-system change does not duplicate
    ''' entries. Items follow the dictionary's key enumeration order.
    ''' </summary>
    Private Sub PopulateUnitComboBox(ByVal units As Dictionary(Of Integer, String))
        cmbUnit.Items.Clear()
        For Each unitNumber As Integer In units.Keys
            cmbUnit.Items.Add(New UnitComboItem(unitNumber, units(unitNumber)))
        Next
    End Sub

    ''' <summary>
    ''' The handler is attached to a shared event, so it must be removed here; otherwise the event
    ''' would keep referencing the message window after the form closes.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        RemoveHandler MessageRaising.LantarelMessage, AddressOf mMsgs.AddCalranexEventMessage
        mMsgs.Close()
    End Sub

    ''' <summary>
    ''' Order matters: mLU.SetupSiteID takes its site ID and connection values from mDI, so mDI must
    ''' be built first. Any exception during setup is reported as PADEP-0016 and handled like a
    ''' failed setup.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim init As Boolean = True

        Try
            mSS = New StringServerWrapper(COMWrapperVersion.VB6COM)
            init = init AndAlso mSS.SetupIsOK
            mDI = New DIWrapper(0, "PADEP", COMWrapperVersion.VB6COM)
            init = init And mDI.SetupIsOK
            mLU = New LTSMainWrapper(COMWrapperVersion.VB6COM)
            ' AndAlso skips SetupSiteID once an earlier setup has failed, so it is never called
            ' with values from a DI wrapper that did not set up.
            init = init AndAlso _
                        mLU.SetupSiteID(mDI.SelectedDahs_SiteID, mDI.SelectedDahs_ConfigConnection, mDI.SelectedDahs_AlarmConnection, mDI.SelectedDahs_DataConnection, mDI.SelectedDahs_DataShortTermConnection, mDI.SelectedDahs_RealtimeConnection)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0016", "Error in loading application: " + String.Format("{0}", ex.Message) + ".")
            init = False
        End Try

        ' Every report control is disabled, so the user can only use the menus, for example to
        ' choose another data system.
        If Not init Then
            Me.cmbUnit.Enabled = False
            Me.txtFile.Enabled = False
            Me.fraRecordSettings.Enabled = False
            Me.cmdBrowse.Enabled = False
            Me.cmdPreview.Enabled = False
            Me.cmdCreate.Enabled = False
            MsgBox("Unable to load CeDAR.", MsgBoxStyle.Critical, "PADEP Utility")
            Return
        End If

        Me.cmbUnit.Enabled = True
        Me.txtFile.Enabled = True
        Me.fraRecordSettings.Enabled = True
        Me.cmdBrowse.Enabled = True
        Me.cmdPreview.Enabled = True
        Me.cmdCreate.Enabled = True

        Me.mPADEPConfig = GetPADEPConfiguration(Me.mDI, True)

        Dim unitDict As Dictionary(Of Integer, String) = Nothing
        If (mPADEPConfig IsNot Nothing) Then
            unitDict = mPADEPConfig.UnitsToReport()
        End If

        ' A configuration that exists but lists no units is treated the same as a missing one.
        If (unitDict Is Nothing) OrElse _
           (unitDict.Count = 0) Then
            Me.cmbUnit.Items.Clear()
            Me.cmbUnit.Enabled = False
            Me.txtFile.Enabled = False
            Me.fraRecordSettings.Enabled = False
            Me.cmdBrowse.Enabled = False
            Me.cmdPreview.Enabled = False
            Me.cmdCreate.Enabled = False
            MsgBox("CeDAR PADEP configuration not found.", MsgBoxStyle.Critical, "PADEP Utility")
        Else
            'load the units into the combobox
            Me.PopulateUnitComboBox(unitDict)
            ' Selecting the first unit fires cmbUnit_SelectedIndexChanged, which clears comments
            ' and fills in the default file name.
            Me.cmbUnit.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Repeats the Load sequence for a data system the user picks. Comments are cleared first
    ''' because they belong to tests of the previous system.
    ''' </summary>
    Private Sub mnuDAHS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDAHS.Click
        Dim newDahsID As Integer

        mfrmLinearityComments.ClearComments()

        Dim init As Boolean = mSS.SetupIsOK

        Try
            ' Because And does not short-circuit, the user is prompted even when the string server
            ' failed; init stays False if either check fails, and that result is acted on after
            ' the Try.
            init = init And mSS.GetDahsIDFromUser(0, newDahsID)

            Me.Cursor = Cursors.WaitCursor

            ' The previous mDI and mLU are released and replaced, so all later reads use the newly
            ' chosen DAHS.
            If mDI IsNot Nothing Then mDI.Dispose()
            If mLU IsNot Nothing Then mLU.Dispose()
            mDI = New DIWrapper(newDahsID, "PADEP", COMWrapperVersion.VB6COM)
            init = init And mDI.SetupIsOK
            mLU = New LTSMainWrapper(COMWrapperVersion.VB6COM)
            init = init AndAlso _
                        mLU.SetupSiteID(mDI.SelectedDahs_SiteID, mDI.SelectedDahs_ConfigConnection, mDI.SelectedDahs_AlarmConnection, mDI.SelectedDahs_DataConnection, mDI.SelectedDahs_DataShortTermConnection, mDI.SelectedDahs_RealtimeConnection)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0017", "Error in selecting DAHS: " + String.Format("{0}", ex.Message) + ".")
            init = False
        Finally
            ' Finally restores the cursor even when wrapper creation throws.
            Me.Cursor = Cursors.Default
        End Try

        ' Unlike Load, the failure path also empties txtFile, so no path built for the previous
        ' data system is left behind.
        If Not init Then
            Me.cmbUnit.Items.Clear()
            Me.cmbUnit.Enabled = False
            Me.txtFile.Text = ""
            Me.txtFile.Enabled = False
            Me.fraRecordSettings.Enabled = False
            Me.cmdBrowse.Enabled = False
            Me.cmdPreview.Enabled = False
            Me.cmdCreate.Enabled = False
            MsgBox("Unable to load CeDAR.", MsgBoxStyle.Critical, "PADEP Utility")
            Return
        End If

        Me.cmbUnit.Enabled = True
        Me.txtFile.Enabled = True
        Me.fraRecordSettings.Enabled = True
        Me.cmdBrowse.Enabled = True
        Me.cmdPreview.Enabled = True
        Me.cmdCreate.Enabled = True

        Me.mPADEPConfig = GetPADEPConfiguration(Me.mDI, True)

        Dim unitDict As Dictionary(Of Integer, String) = Nothing
        If (mPADEPConfig IsNot Nothing) Then
            unitDict = mPADEPConfig.UnitsToReport()
        End If

        If (unitDict Is Nothing) OrElse _
           (unitDict.Count = 0) Then
            Me.cmbUnit.Items.Clear()
            Me.cmbUnit.Enabled = False
            Me.txtFile.Enabled = False
            Me.fraRecordSettings.Enabled = False
            Me.cmdBrowse.Enabled = False
            Me.cmdPreview.Enabled = False
            Me.cmdCreate.Enabled = False
            MsgBox("CeDAR PADEP configuration not found.", MsgBoxStyle.Critical, "PADEP Utility")
        Else
            'load the units into the combobox
            Me.PopulateUnitComboBox(unitDict)
            Me.cmbUnit.SelectedIndex = 0
        End If
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        Me.Close()
    End Sub

    Private Sub mnuMessages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMessages.Click
        Me.mMsgs.Show()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim frmAbout As New frmAbout()
        frmAbout.ShowDialog()
    End Sub

    Private Sub mnuTechnical_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTechnical.Click
        Dim frmSuppt As New frmSupport()
        frmSuppt.ShowDialog()
    End Sub

    ''' <summary>
    ''' Maps the quarter text to the first day of that quarter. For example "Q2" with year text
    ''' parsing to Y gives April 1 of Y. Any text other than Q1 to Q3, including empty, falls
    ''' through to October 1. A year that does not parse falls back to the current year.
    ''' </summary>
    Private Function ReportedPeriodStart() As DateTime
        'computes the report period start of the date selected by combo boxes
        Dim reportQuarter As String = Me.cmbQuarter.Text
        Dim reportYear As Integer

        'Parse year combo box
        If Not Integer.TryParse(Me.cmbYear.Text, reportYear) Then
            reportYear = DateTime.Now.Year
        End If

        'Compute report start
        Dim reportStart As DateTime
        If (reportQuarter = "Q1") Then
            reportStart = New DateTime(reportYear, 1, 1)
        ElseIf (reportQuarter = "Q2") Then
            reportStart = New DateTime(reportYear, 4, 1)
        ElseIf (reportQuarter = "Q3") Then
            reportStart = New DateTime(reportYear, 7, 1)
        Else
            reportStart = New DateTime(reportYear, 10, 1)
        End If

        Return reportStart
    End Function

    ''' <summary>
    ''' Setting e.Cancel keeps focus in the year combo until its text parses as an integer; only the
    ''' parse is checked, not the range.
    ''' </summary>
    Private Sub cmbYear_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbYear.Validating
        'Deny invalid year entries
        Dim reportYear As Integer
        If Not Integer.TryParse(Me.cmbYear.Text, reportYear) Then
            'deny change because does not parse to int32
            MsgBox("Not a valid year.", MsgBoxStyle.Exclamation, "PADEP Utility")
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when nothing is selected or the selected item is not a UnitComboItem;
    ''' configuration lookups then receive unit 0.
    ''' </summary>
    Private Function ReportedUnitNumber() As Integer
        Dim selectedItem As UnitComboItem = TryCast(Me.cmbUnit.SelectedItem, UnitComboItem)
        If (selectedItem IsNot Nothing) Then
            Return selectedItem.UnitNumber
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Comments are keyed by test PID and test date for one unit and period, so any change of unit
    ''' makes them stale. The file name is rebuilt, replacing any path the user typed.
    ''' </summary>
    Private Sub cmbUnit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbUnit.SelectedIndexChanged
        mfrmLinearityComments.ClearComments()
        Me.txtFile.Text = DefaultFileName()
    End Sub

    Private Sub cmbQuarter_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbQuarter.SelectedIndexChanged
        mfrmLinearityComments.ClearComments()
        Me.txtFile.Text = DefaultFileName()
    End Sub

    ''' <summary>
    ''' TextChanged fires on every keystroke as well as on list selection, so comments are cleared
    ''' and the file name rebuilt even for a partly typed year.
    ''' </summary>
    Private Sub cmbYear_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbYear.TextChanged
        mfrmLinearityComments.ClearComments()
        Me.txtFile.Text = DefaultFileName()
    End Sub

    ''' <summary>
    ''' The wait cursor only covers Setup; it is reset before the modal dialog is shown.
    ''' </summary>
    Private Sub cmdSubmitterInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSubmitterInfo.Click
        Me.Cursor = Cursors.WaitCursor
        Dim frm As New frmSubmitterSettings()
        frm.Setup(mLU, mDI)
        Me.Cursor = Cursors.Default
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Gathers the descriptions of the unit's hourly and opacity emission definitions, in the same
    ''' order CreateRecords uses. AddRecords_880 looks these descriptions up under "PaDEP:PDF " keys
    ''' when it fills in PDF names.
    ''' </summary>
    Private Sub cmdEmissionCodeSignatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEmissionCodeSignatures.Click
        Me.Cursor = Cursors.WaitCursor
        'We begin with some error checking.  
        'all hourly and opacity emssion codes are setup for PaDEP reaorts and have a description setup for code cross reference
        Dim reportedUnit As Integer = ReportedUnitNumber()
        Dim descList As New List(Of String)
        Dim ids As List(Of Integer) = mPADEPConfig.HourlyEmissionCodeIDs(reportedUnit)
        If (ids IsNot Nothing) Then
            For Each id As Integer In ids
                Dim configItem As PADEPConfigDefs.PADEPConfigItem
                configItem = mPADEPConfig.HourlyEmissionDefinition(reportedUnit, id)
                If configItem IsNot Nothing Then
                    descList.Add(configItem.Description)
                End If
            Next
        End If
        ids = mPADEPConfig.OpacityEmissionCodeIDs(reportedUnit)
        If (ids IsNot Nothing) Then
            For Each id As Integer In ids
                Dim configItem As PADEPConfigDefs.PADEPConfigItem
                configItem = mPADEPConfig.OpacityDefinition(reportedUnit, id)
                If configItem IsNot Nothing Then
                    descList.Add(configItem.Description)
                End If
            Next
        End If
        ' The cursor was set to wait at the start, so it has to be reset before this early return.
        If (descList.Count <= 0) Then
            'No emissions could be configured
            Me.Cursor = Cursors.Default
            MsgBox("No Emissions are configured.", MsgBoxStyle.Exclamation, "PADEP Utility")
            Return
        End If
        Dim frm As New frmSignaturePDFs()
        frm.SetUp(mLU, mDI, descList)
        Me.Cursor = Cursors.Default
        frm.ShowDialog()
    End Sub

    Private Sub cmdLinearityComments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinearityComments.Click
        'We begin with some error checking.  
        Dim reportedUnit As Integer = ReportedUnitNumber()
        ' A unit with no linearity PIDs configured stops here, before the comments form is
        ' touched.
        Dim idDescrs As Dictionary(Of Integer, String) = mPADEPConfig.PIDsToLoad_QATests_WithDescription(reportedUnit)
        If (idDescrs Is Nothing) OrElse _
           (idDescrs.Count <= 0) Then
            'No tests configured for this unit
            MsgBox("No Linearities are configured for PADEP report.", MsgBoxStyle.Exclamation, "PADEP Utility")
            Return
        End If
        Dim existingComments As System.Collections.Generic.Dictionary(Of Integer, System.Collections.Generic.Dictionary(Of DateTime, String)) = mfrmLinearityComments.GetComments()
        Dim reload As MsgBoxResult = MsgBoxResult.Yes
        ' With no comments entered there is nothing to lose, so reload stays Yes without asking.
        If (existingComments.Count > 0) Then
            reload = MsgBox("Reload Linearities and reset comments?" + vbCrLf + vbCrLf + "No is acceptable if the tests have not been modified outside of this utility.", MsgBoxStyle.YesNo, "PADEP Utility")
        End If
        ' Yes reloads the tests for the selected quarter through Setup, which resets the comments;
        ' a False result means no linearities were found in the period and the dialog is not
        ' shown.
        If (reload = MsgBoxResult.Yes) Then
            Dim periodStart As DateTime = ReportedPeriodStart()
            Dim periodEnd As DateTime = General.CalendarRoutines.GetLastDateTimeInQuarter(periodStart)
            Me.Cursor = Cursors.WaitCursor
            Dim foundLinearities As Boolean = mfrmLinearityComments.Setup(mDI, idDescrs, periodStart, periodEnd)
            Me.Cursor = Cursors.Default
            If (Not foundLinearities) Then
                MsgBox("No Linearities run in reporting period.", MsgBoxStyle.Information, "PADEP Utility")
                Return
            End If
            mfrmLinearityComments.ShowDialog()
        Else
            ' No reopens the dialog with the tests and comments already loaded.
            mfrmLinearityComments.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Example: Q3 of year Y for unit "A/B" gives "PADEPYQ3 A_B gen" followed by the current date
    ''' and time formatted as yyyyMMdd HH.mm, then ".txt". Characters invalid in file names, such as
    ''' '/', become '_'. The time uses dots because ':' is not allowed in file names. If the saved
    ''' folder no longer exists, the current directory is used.
    ''' </summary>
    Private Function DefaultFileName() As String
        'produces the default file name of "PADEP{reportYear}Q{quarter} {unit name} gen{currentdata} {currentTime}.txt"
        Dim periodStart As DateTime = ReportedPeriodStart()

        'Produce default file name
        Dim folder As String = My.Settings.PADEPDir
        If Not IO.Directory.Exists(folder) Then
            folder = IO.Directory.GetCurrentDirectory()
        End If
        Dim unitName As String = Me.cmbUnit.Text
        Dim invalidChars() As Char = IO.Path.GetInvalidFileNameChars()
        For Each charSymbol As Char In invalidChars
            unitName = unitName.Replace(charSymbol, "_"c)
        Next
        Return IO.Path.Combine(folder, String.Format("PADEP{0}Q{1} {2} gen{3:yyyyMMdd HH.mm}.txt", periodStart.Year, CalendarRoutines.GetQuarterNumber(periodStart), unitName, DateTime.Now))
    End Function

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim fileName As String = Me.txtFile.Text
        Dim folder As String = IO.Path.GetDirectoryName(fileName)
        ' The dialog is preset only when the text box's folder exists; otherwise it keeps its
        ' previous state.
        If IO.Directory.Exists(folder) Then
            'Use folder and file name from text box.
            Me.SaveFileDialog1.InitialDirectory = folder
            Me.SaveFileDialog1.FileName = IO.Path.GetFileName(fileName)
        End If

        If (Me.SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel) Then
            'cancel selected
            Return
        End If

        'set file returned by save 
        fileName = Me.SaveFileDialog1.FileName
        Me.txtFile.Text = fileName

        'Set default folder, since changed possibly changed
        folder = IO.Path.GetDirectoryName(fileName)
        ' The chosen folder becomes the default that DefaultFileName uses, and is saved only when
        ' it actually changed.
        If (My.Settings.PADEPDir <> folder) Then
            My.Settings.PADEPDir = folder
            My.Settings.Save()
        End If
    End Sub

    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        'try to open file
        If Not General.UtilityMethods.OpenFileWithApp(Me.txtFile.Text, 0) Then
            MsgBox("Unable to open file " + Me.txtFile.Text + ".", MsgBoxStyle.Critical, "PADEP Utility")
        End If
    End Sub

    ''' <summary>
    ''' The file is written whenever CreateRecords produced a collection, even if records were
    ''' flagged with errors. A save failure is reported in preference to creation errors.
    ''' </summary>
    Private Sub cmdCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreate.Click
        Dim pRecords As RecordsBase.PADEPRecords = Nothing

        Me.Cursor = Cursors.WaitCursor

        'Create file in memory
        Dim createdOK As Boolean = CreateRecords(pRecords) AndAlso pRecords IsNot Nothing

        'write collection file
        Dim savedOK As Boolean = False
        If pRecords IsNot Nothing Then
            savedOK = pRecords.WriteToFile(Me.txtFile.Text)
        End If

        Me.Cursor = Cursors.Default

        If Not savedOK Then
            MsgBox(String.Format("Error saving file {0}.", IO.Path.GetFileName(Me.txtFile.Text)), MsgBoxStyle.Critical, "PADEP Utility")
        ElseIf Not createdOK Then
            MsgBox("File created with errors." + vbCrLf + "Check message log for error details.", MsgBoxStyle.Exclamation, "PADEP Utility")
        End If
    End Sub

    ''' <summary>
    ''' All imports run first, under one progress window. Record generation then runs each type in a
    ''' fixed order: 801/802, 880, 884, 888, 892. Each step has its own Try, so an exception in one
    ''' type is logged as PADEP-0018 and the later types still run.
    ''' </summary>
    Private Function CreateRecords(ByRef paRecords As RecordsBase.PADEPRecords) As Boolean
        Dim success As Boolean = True

        'Import settings
        Dim dpaNumerics As Lantarel.Common.General.DPADictionary = Nothing
        Dim settingsGeneral As Dictionary(Of String, String) = Nothing
        Dim settingsResultCodes As Dictionary(Of String, String) = Nothing
        Dim qaTestData As Dictionary(Of Integer, Dictionary(Of DateTime, SortedList(Of DateTime, QARecordWrapper))) = Nothing
        Dim qaComments As Dictionary(Of Integer, Dictionary(Of DateTime, String)) = Nothing
        Dim exOpac As Dictionary(Of Integer, SortedDictionary(Of DateTime, DataImport.OpacityExcessEmissionData)) = Nothing

        'Disable 
        Me.cmdCreate.Enabled = False
        Me.cmdPreview.Enabled = False

        'Gather some settings information
        Dim reportedUnit As Integer = ReportedUnitNumber()
        Dim rptStart As DateTime = ReportedPeriodStart()
        ' The period end and hour count derive from the quarter start; hourCount sizes the hourly
        ' DPA import.
        Dim rptEnd As DateTime = General.CalendarRoutines.GetLastDateTimeInQuarter(rptStart)
        Dim hourCount As Integer = General.CalendarRoutines.GetHoursInQuarter(rptStart)


        'values to load
        Dim loadPIDs As List(Of Integer)

        'Import data
        Dim prog As New frmProgress()
        prog.UpdateProgress(0, 100, "Collecting Data...")
        prog.Show()

        settingsGeneral = DataImport.Import_Settings_General(Me.mLU, Me.mDI, prog)
        'Build a list of emission IDs to get result codes.  Alert to undefined Result codes happends on processing of 880 records.
        Dim emissionRows As List(Of String) = New List(Of String)
        loadPIDs = Me.mPADEPConfig.HourlyEmissionCodeIDs(reportedUnit)
        If loadPIDs IsNot Nothing Then
            For Each pid As Integer In loadPIDs
                Dim configRow As PADEPConfigDefs.PADEPConfigItem = Me.mPADEPConfig.HourlyEmissionDefinition(reportedUnit, pid)
                If configRow IsNot Nothing Then
                    emissionRows.Add(configRow.Description)
                End If
            Next
        End If
        loadPIDs = Me.mPADEPConfig.OpacityEmissionCodeIDs(reportedUnit)
        If loadPIDs IsNot Nothing Then
            For Each pid As Integer In loadPIDs
                Dim configRow As PADEPConfigDefs.PADEPConfigItem = Me.mPADEPConfig.OpacityDefinition(reportedUnit, pid)
                If configRow IsNot Nothing Then
                    emissionRows.Add(configRow.Description)
                End If
            Next
        End If
        'Collect 
        settingsResultCodes = DataImport.Import_Settings_ResultCodes(Me.mLU, Me.mDI, emissionRows, prog)

        'Import data for DPAs
        loadPIDs = mPADEPConfig.PIDsToLoad_DPAs(reportedUnit, General.TimeInterval.OneHour)
        If (loadPIDs IsNot Nothing) AndAlso (loadPIDs.Count > 0) Then
            dpaNumerics = DataImport.Import_NumericMCDPAs(loadPIDs, Me.mDI, rptStart, General.TimeInterval.OneHour, hourCount, prog)
        End If

        'Import data for linearities
        loadPIDs = mPADEPConfig.PIDsToLoad_QATests(reportedUnit)
        If (loadPIDs IsNot Nothing) AndAlso (loadPIDs.Count > 0) Then
            qaTestData = DataImport.Import_Linearities(loadPIDs, Me.mDI, rptStart, rptEnd, prog)
        End If

        'Get linearity comment data
        qaComments = mfrmLinearityComments.GetComments()

        'Import data for excess opacity
        Dim occData As Dictionary(Of Integer, Integer) = mPADEPConfig.PIDsToLoad_Occurrences(reportedUnit)
        If (occData IsNot Nothing) AndAlso (occData.Count > 0) Then
            exOpac = DataImport.Import_ExcessOpacity(occData, mDI, rptStart, rptEnd, prog)
        End If

        'Begin Record Generation
        paRecords = New RecordsBase.PADEPRecords()
        'Create 801,802 Records
        Try
            ' And (not AndAlso) evaluates both sides, so every AddRecords_ step runs even after
            ' success has already become False.
            success = success And AddRecords_801802(paRecords, mPADEPConfig, settingsGeneral, prog)
        Catch ex As Exception
            success = False
            General.MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0018", ex.Message)
        End Try
        Try
            'Create 880 Records
            success = success And AddRecords_880(paRecords, mPADEPConfig, reportedUnit, settingsResultCodes, rptStart, prog)
        Catch ex As Exception
            success = False
            General.MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0018", ex.Message)
        End Try
        Try
            'Create 884 Records
            success = success And AddRecords_884(paRecords, mPADEPConfig, reportedUnit, dpaNumerics, prog)
        Catch ex As Exception
            success = False
            General.MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0018", ex.Message)
        End Try
        Try
            'Create 888 Records
            success = success And AddRecords_888(paRecords, mPADEPConfig, reportedUnit, qaTestData, qaComments, prog)
        Catch ex As Exception
            success = False
            General.MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0018", ex.Message)
        End Try
        Try
            'Create 892 Records
            success = success And AddRecords_892(paRecords, mPADEPConfig, reportedUnit, exOpac, prog)
        Catch ex As Exception
            success = False
            General.MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0018", ex.Message)
        End Try

        prog.Close()
        prog = Nothing

        'End Record Generation

        Me.cmdCreate.Enabled = True
        Me.cmdPreview.Enabled = True

        'Return success code
        Return success
    End Function

    ''' <summary>
    ''' Every field follows one pattern: read key "PaDEP:&lt;field&gt;" from settings, with a
    ''' missing key or Nothing settings giving "". An empty required field raises a Warning, and a
    ''' value over the limit raises a Severe message. Either way success becomes False, but the
    ''' value is stored unchanged and the record is still added. Exactly one 801 and one 802 record
    ''' are added.
    ''' </summary>
    Private Function AddRecords_801802(ByVal paRecordCollection As RecordsBase.PADEPRecords, _
                                ByVal paConfig As PADEPConfigDefs.CeDARPADEPConfiguration, _
                                ByVal settings As System.Collections.Generic.Dictionary(Of String, String), _
                                ByVal prog As Lantarel.Common.General.IProgress) As Boolean

        'Function to add the permitted (DEP required) 801 and 802 records.

        Dim success As Boolean = True

        'Variables for lopp
        Dim val As String = ""
        Dim ival As Integer = 0

        ' Settings are not required here; when they are Nothing, every field reads as empty and
        ' each required field is flagged.
        If (paRecordCollection Is Nothing) OrElse _
           (paConfig Is Nothing) OrElse _
           (prog Is Nothing) Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, "PADEP-0019", "Cannot add records without arguments.")
            Return False
        End If

        prog.UpdateProgress(0, 100, "Processing 801/802 records...")

        Dim rt801 As New RT801()
        'Facility ID is 100 to 99999 (some where the remaining number in the facility ID number.
        If (paConfig.FacilityDefinition() Is Nothing) OrElse _
           ((paConfig.FacilityDefinition.DEPFacilityIDCode < 0) OrElse _
            (paConfig.FacilityDefinition.DEPFacilityIDCode > 99999)) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0020", "Invalid DEP Facility ID Code.")
            ival = 0
        Else
            ival = paConfig.FacilityDefinition.DEPFacilityIDCode
        End If
        rt801.FacilityID = ival
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:FirstName") Then
            val = settings("PaDEP:FirstName")
        Else
            val = ""
        End If
        'First Name is Required but limited to 25 char
        If (String.IsNullOrEmpty(val)) Then
            'missing value
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0021", "Required First Name is missing.")
        ElseIf (val.Length > 25) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0022", "First Name maximum length exceeded.")
        End If
        rt801.FirstName = val
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:MiddleInitial") Then
            val = settings("PaDEP:MiddleInitial")
        Else
            val = ""
        End If
        'Middle Initial is Not Required but limited to 1 char
        If (val.Length > 1) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0023", "Middle Initial maximum length exceeded.")
        End If
        rt801.MiddleInitial = val
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:LastName") Then
            val = settings("PaDEP:LastName")
        Else
            val = ""
        End If
        'Last Name is Required but limited to 25 char
        If (String.IsNullOrEmpty(val)) Then
            'missing value
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0024", "Required Last Name is missing.")
        ElseIf (val.Length > 25) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0025", "Last Name maximum length exceeded.")
        End If
        rt801.LastName = val
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:Title") Then
            val = settings("PaDEP:Title")
        Else
            val = ""
        End If
        'Title is Not Required but limited to 50 char
        If (val.Length > 50) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0026", "Title maximum length exceeded.")
        End If
        rt801.Title = val
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:CompanyName") Then
            val = settings("PaDEP:CompanyName")
        Else
            val = ""
        End If
        'CompanyName is Required but limited to 50 char
        If (String.IsNullOrEmpty(val)) Then
            'missing value
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0027", "Required Company Name is missing.")
        ElseIf (val.Length > 50) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0028", "Company Name maximum length exceeded.")
        End If
        rt801.CompanyName = val
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:Salutation") Then
            val = settings("PaDEP:Salutation")
        Else
            val = ""
        End If
        'Salutation is Required but limited to 50 char
        If (String.IsNullOrEmpty(val)) Then
            'missing value
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0029", "Required Salutation is missing.")
        ElseIf (val.Length > 50) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0030", "Salutation maximum length exceeded.")
        End If
        rt801.Salutation = val
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:StreetLine1") Then
            val = settings("PaDEP:StreetLine1")
        Else
            val = ""
        End If
        'Street Line 1 is Required but limited to 50 char
        If (String.IsNullOrEmpty(val)) Then
            'missing value
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0031", "Required Street Line 1 is missing.")
        ElseIf (val.Length > 50) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0032", "Street Line 1 maximum length exceeded.")
        End If
        rt801.StreetLine1 = val

        'Add this 801 record to the collection
        paRecordCollection.Add(rt801)

        prog.UpdateProgress(50, 100)

        'Now for the 802 record (one only)
        Dim rt802 As New RT802()
        ' The 802 record repeats the 801 facility ID, including the 0 written on failure.
        rt802.FacilityID = rt801.FacilityID
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:StreetLine2") Then
            val = settings("PaDEP:StreetLine2")
        Else
            val = ""
        End If
        'Street Line 2 is Not Required but limited to 50 char
        If (val.Length > 50) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0033", "Street Line 2 maximum length exceeded.")
        End If
        rt802.StreetLine2 = val
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:City") Then
            val = settings("PaDEP:City")
        Else
            val = ""
        End If
        'City is Required but limited to 50 char
        If (String.IsNullOrEmpty(val)) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0034", "Required City is missing.")
        ElseIf (val.Length > 50) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0035", "City maximum length exceeded.")
        End If
        rt802.City = val
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:StateCode") Then
            val = settings("PaDEP:StateCode")
        Else
            val = ""
        End If
        'State Code is Required but limited to 2 char
        If (String.IsNullOrEmpty(val)) Then
            'missing value
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0036", "Required State Code is missing.")
        ElseIf (val.Length > 2) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0037", "State Code maximum length exceeded.")
        End If
        rt802.StateCode = val
        ' Three outcomes: an absent key leaves ival at 0, which fails the range check as "out of
        ' range". Text that does not parse sets the Integer.MinValue marker and is reported as
        ' missing. "12345" parses and passes. "1234567890" fits an Integer but exceeds 999999999,
        ' so it is written as 0.
        ival = 0
        If (settings IsNot Nothing) AndAlso _
           settings.ContainsKey("PaDEP:ZipCode") AndAlso _
           (Not Integer.TryParse(settings("PaDEP:ZipCode"), ival)) Then
            ival = Integer.MinValue
        End If
        'Zip Code is Required but limited integer: 1 to 999999999
        If (ival = Integer.MinValue) Then
            'missing value
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0038", "Required Zip Code is missing.")
            ival = 0
        ElseIf (ival < 1) OrElse _
                (ival > 999999999) Then
            'Zip code out of range
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0039", "Zip Code out of range.")
            ival = 0
        End If
        rt802.ZipCode = ival
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:PhoneNumber") Then
            val = settings("PaDEP:PhoneNumber")
        Else
            val = ""
        End If
        'Phone Number is Required but limited to 10 char
        If (String.IsNullOrEmpty(val)) Then
            'missing value
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0040", "Required Phone Number is missing.")
        ElseIf (val.Length > 10) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0041", "Phone Number maximum length exceeded.")
        End If
        rt802.PhoneNumber = val
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:FaxNumber") Then
            val = settings("PaDEP:FaxNumber")
        Else
            val = ""
        End If
        'Fax Number is Not Required but limited to 10 char
        If (val.Length > 10) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0042", "FAX Number maximum length exceeded.")
        End If
        rt802.FaxNumber = val
        If (settings IsNot Nothing) AndAlso settings.ContainsKey("PaDEP:Email") Then
            val = settings("PaDEP:Email")
        Else
            val = ""
        End If
        'E-MAil is Not Required but limited to 75 char
        If (val.Length > 75) Then
            success = False
            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0043", "E-Mail maximum length exceeded.")
        End If
        rt802.EmailAddress = val

        'Add this 802 record to the collection
        paRecordCollection.Add(rt802)

        prog.UpdateProgress(100, 100)

        Return success
    End Function

    ''' <summary>
    ''' Adds one 880 record per configured emission, hourly definitions first, then opacity. Each
    ''' record gets the emission's result ID, the report period start as its time stamp, and its PDF
    ''' name. A bad field is flagged but the record is still added.
    ''' </summary>
    Private Function AddRecords_880(ByVal paRecordCollection As RecordsBase.PADEPRecords, _
                            ByVal paConfig As PADEPConfigDefs.CeDARPADEPConfiguration, _
                            ByVal unit As Integer, _
                            ByVal sigData As System.Collections.Generic.Dictionary(Of String, String), _
                            ByVal reportDate As DateTime, _
                            ByVal prog As Lantarel.Common.General.IProgress) As Boolean

        'Function to add the emission result codes (880) record.

        Dim success As Boolean = True

        'Variables for lopp
        Dim val As String = ""
        Dim ival As Integer = 0

        If (paRecordCollection Is Nothing) OrElse _
           (paConfig Is Nothing) OrElse _
           (prog Is Nothing) Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, "PADEP-0044", "Cannot add records without arguments.")
            Return False
        End If

        prog.UpdateProgress(0, 100, "Processing 880 records...")

        'Build a list of config items from which to travese and add records
        Dim configItems As List(Of PADEPConfigDefs.PADEPConfigItem) = New List(Of PADEPConfigDefs.PADEPConfigItem)
        Dim resultCodeIDs As List(Of Integer) = Nothing
        resultCodeIDs = paConfig.HourlyEmissionCodeIDs(unit)
        If (resultCodeIDs IsNot Nothing) Then
            For Each resultCodeID As Integer In resultCodeIDs
                Dim item As PADEPConfigDefs.PADEPConfigItem = paConfig.HourlyEmissionDefinition(unit, resultCodeID)
                If item IsNot Nothing Then
                    configItems.Add(item)
                End If
            Next
        End If
        resultCodeIDs = paConfig.OpacityEmissionCodeIDs(unit)
        If (resultCodeIDs IsNot Nothing) Then
            For Each resultCodeID As Integer In resultCodeIDs
                Dim item As PADEPConfigDefs.PADEPConfigItem = paConfig.OpacityDefinition(unit, resultCodeID)
                If item IsNot Nothing Then
                    configItems.Add(item)
                End If
            Next
        End If

        'Generate records, configItems Count corresponds to the 880 record count
        For recIDX As Integer = 0 To configItems.Count - 1
            ' Progress for 4 items reports 0, 25, 50 and 75; an empty list skips the loop, so the
            ' division by Count never runs with zero.
            prog.UpdateProgress(CType((recIDX * 100) / configItems.Count, Integer), 100)
            Dim item As PADEPConfigDefs.PADEPConfigItem = configItems(recIDX)

            'Get data for record from item
            Dim rt880 As New RT880()
            'Get valid ID code Result ID Code is integer: 1 to 999999999
            If (item.EmissionResultIDCode < 0) OrElse _
                (item.EmissionResultIDCode > 999999999) Then
                success = False
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0045", "Invalid Emission Result ID Code.")
                ival = 0
            Else
                ival = item.EmissionResultIDCode
            End If
            rt880.EmissionResultID = ival


            ' Every 880 record carries the same time stamp: the first instant of the reported
            ' quarter.
            rt880.TStamp = reportDate

            ' The PDF name is stored under "PaDEP:PDF " plus the emission description, so renaming
            ' a description in the configuration orphans its stored PDF name.
            If (sigData IsNot Nothing) AndAlso sigData.ContainsKey("PaDEP:PDF " & item.Description) Then
                val = sigData("PaDEP:PDF " & item.Description)
            Else
                val = ""
            End If
            'NameofPDF File Name is Required but limited to 25 char
            If (String.IsNullOrEmpty(val)) Then
                'missing value
                success = False
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0046", "Required PDF File Name is missing.")
            ElseIf (val.Length > 25) Then
                success = False
                MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0047", "PDF File Name maximum length exceeded.")
            End If
            rt880.NameofPDF = val

            'Add this 880 record to the collection
            paRecordCollection.Add(rt880)
        Next

        prog.UpdateProgress(100, 100)

        If resultCodeIDs IsNot Nothing Then resultCodeIDs.Clear()
        resultCodeIDs = Nothing
        configItems.Clear()
        configItems = Nothing

        Return success
    End Function

    ''' <summary>
    ''' Adds one 884 record per hour of DPA data for each configured emission, hourly definitions
    ''' first, then opacity. Each record carries the hour value plus the process, monitor and MODC
    ''' code texts built from four parallel DPAs (emission, monitor, MODC, process code) and an
    ''' optional override DPA. An emission that fails validation adds no records at all.
    ''' </summary>
    Private Function AddRecords_884(ByVal paRecordCollection As RecordsBase.PADEPRecords, _
                        ByVal paConfig As PADEPConfigDefs.CeDARPADEPConfiguration, _
                        ByVal unit As Integer, _
                        ByVal dpas As Lantarel.Common.General.DPADictionary, _
                        ByVal prog As Lantarel.Common.General.IProgress) As Boolean

        'Function to add the HCDE Emission Summary Information (884) record.

        Dim success As Boolean = True
        Dim totalDays As Decimal
        Dim currentDay As Decimal
        Dim reportStart As DateTime

        If (paRecordCollection Is Nothing) OrElse _
           (paConfig Is Nothing) OrElse _
           (dpas Is Nothing) OrElse _
           (prog Is Nothing) Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, "PADEP-0048", "Cannot add records without arguments.")
            Return False
        End If

        prog.UpdateProgress(0, 100, "Processing 884 records...")

        'Build a list of config items from which to travese and add records
        Dim configItems As List(Of PADEPConfigDefs.PADEPConfigItem) = New List(Of PADEPConfigDefs.PADEPConfigItem)
        Dim resultCodeIDs As List(Of Integer) = Nothing
        resultCodeIDs = paConfig.HourlyEmissionCodeIDs(unit)
        If (resultCodeIDs IsNot Nothing) Then
            For Each resultCodeID As Integer In resultCodeIDs
                Dim item As PADEPConfigDefs.PADEPConfigItem = paConfig.HourlyEmissionDefinition(unit, resultCodeID)
                If item IsNot Nothing Then
                    configItems.Add(item)
                End If
            Next
        End If
        resultCodeIDs = paConfig.OpacityEmissionCodeIDs(unit)
        If (resultCodeIDs IsNot Nothing) Then
            For Each resultCodeID As Integer In resultCodeIDs
                Dim item As PADEPConfigDefs.PADEPConfigItem = paConfig.OpacityDefinition(unit, resultCodeID)
                If item IsNot Nothing Then
                    configItems.Add(item)
                End If
            Next
        End If

        'Update Progress.
        totalDays = New Decimal(configItems.Count)
        currentDay = Decimal.Zero
        reportStart = Nothing
        If (dpas.FirstItem IsNot Nothing) Then
            reportStart = dpas.FirstItem.BeginDate
            'hours in period is hours in report quater divided by days in quarter
            Dim daysInQuarter As Decimal = CType(CalendarRoutines.GetHoursInQuarter(reportStart) / 24.0, Decimal)
            totalDays = totalDays * daysInQuarter
        End If

        'Generate records, iterate over configItems, add a record for each DPA data, configItems Count corresponds to result code
        'emission count
        For recIDX As Integer = 0 To configItems.Count - 1
            'Display progress record
            prog.UpdateProgress(CInt((currentDay * 100) / totalDays), 100)
            Dim item As PADEPConfigDefs.PADEPConfigItem = configItems(recIDX)

            'Get emission specific values
            Dim resultIDCode As Integer = item.EmissionResultIDCode
            Dim emissionPID As Integer = item.PID
            Dim monitorPID As Integer = item.MonitorCodePID
            Dim modcPID As Integer = item.MODCPID
            Dim pcPID As Integer = item.ProcessCodePID
            'process code defined as manual and override PID set
            Dim arePCOverrides As Boolean = False
            Dim pcOverridePID As Integer = item.ValueReplacementPID
            Dim modcDetermination As MCPCConversions.MODCDeterminationEnum = item.MODCDetermination
            Dim mcOnline As Boolean = item.MCOnline
            Dim subsInvalid As Boolean = item.SubstitutedDataIsInvalid
            ' Substitution checking applies only when a monitor-code PID is set and differs from
            ' the emission PID; a value-replacement PID turns it off below.
            Dim hasSubstitutions As Boolean = (monitorPID <> 0) AndAlso (Not (emissionPID = monitorPID))

            'The following will be valued in loop
            Dim emMC As TermiteDecimalMC = Nothing
            Dim substitutedMC As TermiteDecimalMC = Nothing
            Dim MODCMC As TermiteDecimalMC = Nothing
            Dim pcMC As TermiteDecimalMC = Nothing
            'If declared separately for highest efficiency
            'Move DPAs to buffers for faster access
            Dim emMCBuffer As DPANumeric(Of TermiteDecimalMC) = TryCast(dpas.ItemOrNothing(PIDFunctions.PIDToStr(emissionPID)), DPANumeric(Of TermiteDecimalMC))
            Dim monMCBuffer As DPANumeric(Of TermiteDecimalMC) = TryCast(dpas.ItemOrNothing(PIDFunctions.PIDToStr(monitorPID)), DPANumeric(Of TermiteDecimalMC))
            Dim modcMCBuffer As DPANumeric(Of TermiteDecimalMC) = TryCast(dpas.ItemOrNothing(PIDFunctions.PIDToStr(modcPID)), DPANumeric(Of TermiteDecimalMC))
            Dim pcMCBuffer As DPANumeric(Of TermiteDecimalMC) = TryCast(dpas.ItemOrNothing(PIDFunctions.PIDToStr(pcPID)), DPANumeric(Of TermiteDecimalMC))
            Dim overrideBuffer As DPANumeric(Of TermiteDecimalMC) = Nothing
            ' A nonzero value-replacement PID means its DPA must also be present, with the same
            ' count, before any records are written.
            If (pcOverridePID <> 0) Then
                'Process code sourced from CeDAR config's value replacement entry
                arePCOverrides = True
                overrideBuffer = TryCast(dpas.ItemOrNothing(PIDFunctions.PIDToStr(pcOverridePID)), DPANumeric(Of TermiteDecimalMC))
                'Then ValueReplacement data is used, never substituted
                hasSubstitutions = False
            End If

            ' Checked once per emission: a code outside 1 to 999999999 drops all of that
            ' emission's hours.
            If (resultIDCode < 1) OrElse (resultIDCode > 999999999) Then
                'Invalid result code, skip record add
                success = False
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0049", _
                                            String.Format("Invalid Emission Result ID Code {0}.", resultIDCode))
            ElseIf (emMCBuffer Is Nothing) OrElse _
               (monMCBuffer Is Nothing) OrElse _
               (pcMCBuffer Is Nothing) OrElse _
               (modcMCBuffer Is Nothing) OrElse _
               (arePCOverrides AndAlso (overrideBuffer Is Nothing)) Then
                'Error getting dpas for emission
                success = False
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0050", _
                                            String.Format("Unable to retrieve DPAs for emission ID {0}", resultIDCode))
            ElseIf (emMCBuffer.Count <> monMCBuffer.Count) OrElse _
                   (emMCBuffer.Count <> modcMCBuffer.Count) OrElse _
                   (emMCBuffer.Count <> pcMCBuffer.Count) OrElse _
                   (arePCOverrides AndAlso (emMCBuffer.Count <> overrideBuffer.Count)) Then
                'Different DPA counts
                success = False
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0051", _
                                            String.Format("DPA count descrepency of retrieved data found for emission ID {0}.", resultIDCode))
            Else
                'Loop over the terms and create the records
                For dataIDX As Integer = 0 To emMCBuffer.Count - 1
                    'Get requisit data
                    Dim lTStamp As DateTime = emMCBuffer.TimestampForIndex(dataIDX)
                    emMC = emMCBuffer.GetVMC_DecimalMC(dataIDX)
                    substitutedMC = monMCBuffer.GetVMC_DecimalMC(dataIDX)
                    MODCMC = modcMCBuffer.GetVMC_DecimalMC(dataIDX)
                    pcMC = pcMCBuffer.GetVMC_DecimalMC(dataIDX)
                    Dim pcCodeRaw As PCFunctions.PCEnum
                    Dim customPCCode As String
                    Dim mcCodeText As String
                    Dim modcCodeText As String
                    'Valuae process code
                    If (System.Enum.IsDefined(GetType(PCFunctions.PCEnum), CInt(pcMC.GetValueOrDefault()))) Then
                        pcCodeRaw = CType(CInt(pcMC.Value), PCFunctions.PCEnum)
                        customPCCode = MCPCConversions.PCToPC(pcCodeRaw)
                    Else
                        'use custom PC code
                        Dim customPC As DPA(Of String) = mDI.Param_GetDPA_String(pcPID, lTStamp, 1, TimeInterval.OneHour, "PADEP-0064")
                        Dim pcText As String = ""
                        If (customPC IsNot Nothing) Then
                            pcText = customPC.GetValue(0)
                        End If
                        If String.IsNullOrEmpty(pcText) Then
                            'No valid element Found
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0052", _
                                                        String.Format("{0} is not a valid process code.", pcMC.GetValueOrDefault()), _
                                                        "TStamp= " + lTStamp.ToString())
                            customPCCode = MCPCConversions.CONST_PC_NORMAL
                        ElseIf (pcText.Length > 2) Then
                            'too long
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0053", _
                                                        String.Format("Custom PC {0} exceeds maximum length.", pcText))
                            customPCCode = pcText.Substring(0, 2)
                        Else
                            'good to go
                            customPCCode = pcText
                            If (customPCCode.Length = 1) Then
                                customPCCode = customPCCode + " "
                            End If
                        End If
                    End If
                    'Value monitor code
                    mcCodeText = MCPCConversions.CedarMCToPadepMC(substitutedMC.MC, subsInvalid, mcOnline)
                    'Value modc code
                    If Not mcOnline Then
                        modcCodeText = MCPCConversions.CedarMCToPadepMODC(MODCMC.MC, modcDetermination)
                    Else
                        'override by online status
                        modcCodeText = MCPCConversions.CONST_MODC_PRIMARY
                    End If
                    'Error check process and monitor code
                    If (customPCCode = MCPCConversions.CONST_PC_UNKNOWN) OrElse _
                       (mcCodeText = MCPCConversions.CONST_MC_UNKNOWN) OrElse _
                       (mcCodeText = "???") Then
                        success = False
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0054", "Unhandled PC/MC found.", _
                                                    "TSTamp= " + lTStamp.ToString(), _
                                                    "PC= " + CInt(pcCodeRaw).ToString(), _
                                                    "MC= " + CInt(substitutedMC.MC).ToString(), _
                                                    "MODC= " + CInt(MODCMC.MC).ToString())
                    End If

                    'Value hour value
                    Dim hourValue As Decimal = 0D
                    ' Hour value rules: a good monitor code takes the emission value, and a down
                    ' code leaves 0. Any other code takes the override value and the MODC derived
                    ' from the override's MC when an override PID is set. Without an override, it
                    ' takes the emission value only if the emission MC is good, and 0 otherwise.
                    If MCFunctions.IsMonitorCodeGood(substitutedMC.MC) Then
                        hourValue = emMC.ValueOrZero
                    ElseIf Not MCFunctions.IsMonitorCodeDown(substitutedMC.MC) Then
                        ' With substitutions configured, a non-good monitor code is expected to
                        ' come with a good emission value; otherwise PADEP-0055 is raised for that
                        ' hour.
                        If (hasSubstitutions) AndAlso Not MCFunctions.IsMonitorCodeGood(emMC.MC) Then
                            success = False
                            General.MessageRaising.RaiseMessage(SeverityLevel.Severe, "PADEP-0055", "Substituted MC expected.", _
                                                                "TStamp=" + lTStamp.ToString(), "PID=" + PIDFunctions.PIDToStr(emissionPID))
                        End If
                        If arePCOverrides Then
                            Dim overrideMC As TermiteDecimalMC = overrideBuffer.GetVMC_DecimalMC(dataIDX)
                            hourValue = overrideMC.ValueOrZero
                            modcCodeText = MCPCConversions.CedarMCToPadepMODC(overrideMC.MC, modcDetermination)
                        ElseIf MCFunctions.IsMonitorCodeGood(emMC.MC) Then
                            hourValue = emMC.ValueOrZero
                        End If
                    End If

                    'Create new record
                    Dim rt884 As New RT884()
                    rt884.EmissionResultID = resultIDCode
                    rt884.TStamp = lTStamp
                    rt884.HourValue = hourValue
                    rt884.PC = customPCCode
                    rt884.MC = mcCodeText
                    rt884.MODC = modcCodeText

                    'add rocord
                    paRecordCollection.Add(rt884)

                    'Control for new day
                    If lTStamp.Date <> reportStart.Date Then
                        reportStart = lTStamp
                        currentDay = currentDay + Decimal.One
                        If (currentDay > totalDays) Then
                            currentDay = totalDays
                        End If
                        prog.UpdateProgress(CInt((currentDay * 100) / totalDays), 100)
                    End If

                Next
            End If
        Next

        prog.UpdateProgress(100, 100)

        If resultCodeIDs IsNot Nothing Then resultCodeIDs.Clear()
        resultCodeIDs = Nothing
        configItems.Clear()
        configItems = Nothing

        Return success
    End Function

    ''' <summary>
    ''' Adds one 888 record per valid linearity test for each configured analyzer. Tests are grouped
    ''' by their last-good date and, within a group, ordered by test date. Each record carries
    ''' absolute and percentage differences between reference and response averages at the low, mid
    ''' and high levels, plus any comment entered for that PID and test date.
    ''' </summary>
    Private Function AddRecords_888(ByVal paRecordCollection As RecordsBase.PADEPRecords, _
                            ByVal paConfig As PADEPConfigDefs.CeDARPADEPConfiguration, _
                            ByVal unit As Integer, _
                            ByVal qaTests As System.Collections.Generic.Dictionary(Of Integer, System.Collections.Generic.Dictionary(Of System.DateTime, System.Collections.Generic.SortedList(Of System.DateTime, CedarAxBridge.QARecordWrapper))), _
                            ByVal qaComments As System.Collections.Generic.Dictionary(Of Integer, System.Collections.Generic.Dictionary(Of System.DateTime, String)), _
                            ByVal prog As Lantarel.Common.General.IProgress) As Boolean

        'Function to add the Linearity Error Test Summary Records (888) record.

        Dim success As Boolean = True

        If (paRecordCollection Is Nothing) OrElse _
           (paConfig Is Nothing) OrElse _
           (prog Is Nothing) Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, "PADEP-0056", "Cannot add records without arguments.")
            Return False
        End If

        prog.UpdateProgress(0, 100, "Processing 888 records...")

        'Build a list of config items from which to travese and add records
        Dim configItems As List(Of PADEPConfigDefs.PADEPConfigItem) = New List(Of PADEPConfigDefs.PADEPConfigItem)
        Dim analyzerIDs As List(Of Long) = Nothing
        analyzerIDs = paConfig.LinearityAnalyzerIDs(unit)
        If (analyzerIDs IsNot Nothing) Then
            For Each analyzerID As Long In analyzerIDs
                Dim item As PADEPConfigDefs.PADEPConfigItem = paConfig.LinearityDefinition(unit, analyzerID)
                If item IsNot Nothing Then
                    configItems.Add(item)
                End If
            Next
        End If

        'Display record count.
        Dim recCount As Integer = configItems.Count

        'Generate records, configItems Count corresponds to the 888 record count
        For recIDX As Integer = 0 To configItems.Count - 1
            ' recCount is the loop bound, so the division only runs when it is at least 1.
            prog.UpdateProgress(CType(recIDX * 100 / recCount, Integer), 100)
            Dim item As PADEPConfigDefs.PADEPConfigItem = configItems(recIDX)

            'local variables for processing
            Dim analyzerID As Long = item.AnalyzerIDCode
            Dim pid As Integer = item.PID
            ' Declared outside the loops because it is reused as the For Each variable over each
            ' PID's groups.
            Dim dateLastGood As DateTime = Nothing
            Dim testDate As DateTime = Nothing
            Dim lowResponse As Decimal? = Nothing
            Dim lowReference As Decimal? = Nothing
            Dim midResponse As Decimal? = Nothing
            Dim midReference As Decimal? = Nothing
            Dim highResponse As Decimal? = Nothing
            Dim highReference As Decimal? = Nothing
            Dim commentText As String = ""
            'Invalid test dates produce alert
            'TestID is integer: 1 to 8 valid, records reported will be 1 to 8

            'Process data for runs flagged "for report"
            If (qaTests IsNot Nothing) AndAlso qaTests.ContainsKey(pid) Then
                'Subdictionary has keys in order of LQA last run, e.g. 0 is most recent
                For Each dateLastGood In qaTests(pid).Keys
                    'Subsubdictionary has keys in order of testNumberFound from lowest, run may repeat if test number rolls over
                    'the test date is the date the test number was started, thus the date month may advance without starting 
                    'a new PADEP report
                    For testIndex As Integer = 0 To qaTests(pid)(dateLastGood).Count - 1
                        ' Keys(testIndex) reads the SortedList in ascending test-date order, so
                        ' testIndex 0 is the earliest test of the group.
                        testDate = qaTests(pid)(dateLastGood).Keys(testIndex)
                        'Test getc reposnse/reference values for record
                        Dim qaRecordWrapper As CedarAxBridge.QARecordWrapper = qaTests(pid)(dateLastGood)(testDate)
                        lowResponse = DataImport.ParseQATestXML_Linearity_ResponseAverage(DataImport.LinearityInjLevelEnum.LOW, qaRecordWrapper.TestInfo, qaRecordWrapper.TestType)
                        lowReference = DataImport.ParseQATestXML_Linearity_ReferenceAverage(DataImport.LinearityInjLevelEnum.LOW, qaRecordWrapper.TestInfo, qaRecordWrapper.TestType)
                        midResponse = DataImport.ParseQATestXML_Linearity_ResponseAverage(DataImport.LinearityInjLevelEnum.MID, qaRecordWrapper.TestInfo, qaRecordWrapper.TestType)
                        midReference = DataImport.ParseQATestXML_Linearity_ReferenceAverage(DataImport.LinearityInjLevelEnum.MID, qaRecordWrapper.TestInfo, qaRecordWrapper.TestType)
                        highResponse = DataImport.ParseQATestXML_Linearity_ResponseAverage(DataImport.LinearityInjLevelEnum.HIGH, qaRecordWrapper.TestInfo, qaRecordWrapper.TestType)
                        highReference = DataImport.ParseQATestXML_Linearity_ReferenceAverage(DataImport.LinearityInjLevelEnum.HIGH, qaRecordWrapper.TestInfo, qaRecordWrapper.TestType)

                        'Set record state for errors
                        If (Not lowReference.HasValue) OrElse _
                            (Not lowResponse.HasValue) OrElse _
                            (Not midReference.HasValue) OrElse _
                            (Not midResponse.HasValue) OrElse _
                            (Not highReference.HasValue) OrElse _
                            (Not highResponse.HasValue) Then
                            'Test data does not exist
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0057", _
                                                        String.Format("Invalid run data for pid {0} on {1}.", PIDFunctions.PIDToStr(pid), testDate))
                            Continue For
                        ElseIf (midReference.Value <= Decimal.Zero) OrElse _
                            (highReference.Value <= Decimal.Zero) OrElse _
                            (lowReference.Value < Decimal.Zero) Then
                            'Reference is not a valid linearity injection data
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0058", _
                                                        String.Format("Invalid reference data for pid {0} on {1}.", PIDFunctions.PIDToStr(pid), testDate))
                            Continue For
                        ElseIf (testIndex > 7) Then
                            'Number of tests exceeds PADEP report allowance of 8 tests, instead of blowing up simply ignore these tests.
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0059", _
                                                        String.Format("Test ID range exceedence for pid {0} on {1}, ignoring extra tests for day.", PIDFunctions.PIDToStr(pid), testDate))
                            'we may continue processing the tests for this unit though, since this test will not be reported outside of csv, and HTML reports
                            Continue For
                        ElseIf (analyzerID <= 0) OrElse (analyzerID > 9999999999999) Then
                            success = False
                            MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0060", _
                                                        String.Format("Invalid Analyzer ID Code {0}.", analyzerID))
                            Continue For
                        End If

                        'Process comments
                        'Comments are loaded and validated when the report is initalized.  We assume that any processing or unit changes have cleared any invalid out of band linearity comments.
                        If (qaComments IsNot Nothing) AndAlso qaComments.ContainsKey(pid) AndAlso qaComments(pid).ContainsKey(testDate) Then
                            commentText = qaComments(pid)(testDate)
                        Else
                            commentText = ""
                        End If

                        'Set record values
                        Dim rt888 As New RT888()
                        rt888.AnalyzerID = analyzerID
                        ' The record's time stamp is the group's last-good date, not the
                        ' individual test date, so all tests of a group share it and differ only
                        ' by TestID.
                        rt888.TStamp = dateLastGood
                        rt888.TestID = testIndex + 1
                        Const FAIL_FLAG As Integer = 1
                        Dim delta As Decimal = 0D
                        ' Example: reference 50 and response 51.2 give delta 1.2 and a percentage
                        ' of 1.2 × 100 / 50 = 2.4. Math.Round on Decimal rounds midpoints to even,
                        ' so 0.25 becomes 0.2.
                        delta = Math.Abs(lowReference.Value - lowResponse.Value)
                        rt888.LowResultUnits = delta
                        If (FAIL_FLAG <> 0) Then
                            ' Low reference may be zero, which passed validation; dividing by it
                            ' is avoided by writing 999.9 instead.
                            If (lowReference.Value = Decimal.Zero) Then
                                rt888.LowResultPercentage = New Decimal?(999.9D)
                            Else
                                rt888.LowResultPercentage = New Decimal?(Math.Round(delta * 100 / lowReference.Value, 1))
                            End If
                        Else
                            rt888.LowResultPercentage = Nothing
                        End If
                        delta = Math.Abs(midReference.Value - midResponse.Value)
                        rt888.MidResultUnits = delta
                        If (FAIL_FLAG <> 0) Then
                            ' Mid and high references were required to be above zero earlier, so
                            ' these divisions cannot be by zero.
                            rt888.MidResultPercentage = New Decimal?(Math.Round(delta * 100 / midReference.Value, 1))
                        Else
                            rt888.MidResultPercentage = Nothing
                        End If
                        delta = Math.Abs(highReference.Value - highResponse.Value)
                        rt888.HighResultUnits = delta
                        If (FAIL_FLAG <> 0) Then
                            rt888.HighResultPercentage = New Decimal?(Math.Round(delta * 100 / highReference.Value, 1))
                        Else
                            rt888.HighResultPercentage = Nothing
                        End If
                        rt888.Comments = commentText

                        'Add record
                        paRecordCollection.Add(rt888)
                    Next
                Next
            End If

        Next

        prog.UpdateProgress(100, 100)

        If analyzerIDs IsNot Nothing Then analyzerIDs.Clear()
        analyzerIDs = Nothing
        configItems.Clear()
        configItems = Nothing

        Return success
    End Function

    ''' <summary>
    ''' Adds one 892 record per occurrence date for each configured opacity emission, copying the
    ''' incident counts and the highest and fourth-highest one-minute averages from the imported
    ''' excess opacity data. An out-of-range result code skips that emission entirely.
    ''' </summary>
    Private Function AddRecords_892(ByVal paRecordCollection As RecordsBase.PADEPRecords, _
                                ByVal paConfig As PADEPConfigDefs.CeDARPADEPConfiguration, _
                                ByVal unit As Integer, _
                                ByVal opacData As System.Collections.Generic.Dictionary(Of Integer, System.Collections.Generic.SortedDictionary(Of System.DateTime, DataImport.OpacityExcessEmissionData)), _
                                ByVal prog As Lantarel.Common.General.IProgress) As Boolean

        'Function to add the Excess Emission in Opacity Summary information records (892 record).

        Dim success As Boolean = True

        If (paRecordCollection Is Nothing) OrElse _
           (paConfig Is Nothing) OrElse _
           (prog Is Nothing) Then
            MessageRaising.RaiseMessage(SeverityLevel.Information, "PADEP-0061", "Cannot add records without arguments.")
            Return False
        End If

        prog.UpdateProgress(0, 100, "Processing 892 records...")

        'Build a list of config items from which to travese and add records
        Dim configItems As List(Of PADEPConfigDefs.PADEPConfigItem) = New List(Of PADEPConfigDefs.PADEPConfigItem)
        Dim resultCodeIDs As List(Of Integer) = Nothing
        resultCodeIDs = paConfig.OpacityEmissionCodeIDs(unit)
        If (resultCodeIDs IsNot Nothing) Then
            For Each resultCodeID As Integer In resultCodeIDs
                Dim item As PADEPConfigDefs.PADEPConfigItem = paConfig.OpacityDefinition(unit, resultCodeID)
                If item IsNot Nothing Then
                    configItems.Add(item)
                End If
            Next
        End If

        'Display record count.
        Dim recCount As Integer = configItems.Count

        'Generate records, configItems Count corresponds to the 892 record count
        For recIDX As Integer = 0 To configItems.Count - 1
            prog.UpdateProgress(CType(recIDX * 100 / recCount, Integer), 100)
            Dim item As PADEPConfigDefs.PADEPConfigItem = configItems(recIDX)

            'local variables for processing
            Dim resultIDCode As Integer = item.EmissionResultIDCode
            ' The imported opacity data is keyed by this occurrence PID, not by the emission's
            ' data PID.
            Dim pid As Integer = item.OccPID

            'Emission ID Code: Required, Integer: 1 to 999999999
            If (resultIDCode < 0) OrElse _
               (resultIDCode > 999999999) Then
                success = False
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0062", _
                                            String.Format("Emission Result ID Code {0} out of range.", resultIDCode))
                Continue For
            End If

            'Validate input data
            If (opacData IsNot Nothing) AndAlso opacData.ContainsKey(pid) Then
                ' Hours come from a SortedDictionary, so records are written in date order. A pid
                ' with no data gives no records and no message.
                For Each occDate As DateTime In opacData(pid).Keys
                    Dim hourData As DataImport.OpacityExcessEmissionData = opacData(pid)(occDate)
                    ' A date with no data object is flagged and skipped, while the remaining dates
                    ' of the same emission are still written.
                    If (hourData Is Nothing) Then
                        success = False
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0063", _
                                                    String.Format("Error processing opacity data for pid {0} on {1}.", PIDFunctions.PIDToStr(pid), occDate))
                        Continue For
                    End If
                    'Construct record from data             
                    Dim rt892 As New RT892()
                    rt892.EmissionResultID = resultIDCode
                    rt892.TStamp = occDate
                    rt892.NumIncidentsAbove2 = hourData.IncidentCountAboveStandard2
                    rt892.NumIncidentsBetween1And2 = hourData.IncidentCountAboveStandard1BelowStandard2
                    rt892.HighestOneMinAvg = hourData.Highest1MinAverage
                    rt892.FourthHighestOneMinAvg = hourData.FourthHighest1MinAverage
                    'add record
                    paRecordCollection.Add(rt892)
                Next
            End If
        Next

        prog.UpdateProgress(100, 100)

        If resultCodeIDs IsNot Nothing Then resultCodeIDs.Clear()
        resultCodeIDs = Nothing
        configItems.Clear()
        configItems = Nothing

        Return success
    End Function
End Class
