' Builds a quarterly performance workbook from an Excel template using Aspose.Cells. On load, the
' form gets a DAHS ID through the string-server wrapper. It then has the RGEngWrapper list unit,
' downtime, exceedance and quarterly-report parameters, groups them by unit number, and adds one
' ctrlParameterPerfomance tab per unit ahead of the last, facility tab. Choosing a template fills
' each tab's sheet choices. CreateReport copies the template to the destination and writes
' computed values into report sheets. It then embeds generated reports as OLE objects on
' attachment sheets, saves, and deletes the temporary report files, all through the engine wrapper
' set up at load.
Imports System.IO
Imports Lantarel.Common.General

Public Class frmMain

    ''' <summary>
    ''' Pairs a parameter's display name with its ID; ToString returns the name, so a list control
    ''' holding these shows the name.
    ''' </summary>
    Friend Class ParamInfo
        Public ParamName As String
        Public ParamID As Integer

        ''' <summary>
        ''' Hidden so every instance is built with both a name and an ID.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal pid As Integer)
            ParamName = name
            ParamID = pid
        End Sub

        Public Overrides Function ToString() As String
            Return ParamName
        End Function
    End Class

    ''' <summary>
    ''' Name and ID of a configured quarterly report; a list of these is handed to the facility
    ''' tab's imports control for display.
    ''' </summary>
    Friend Class ConfiguredReportItem
        Public ReportName As String
        Public ReportID As Integer

        Private Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal id As Integer)
            ReportName = name
            ReportID = id
        End Sub

        Public Overrides Function ToString() As String
            Return ReportName
        End Function
    End Class

    ''' <summary>
    ''' Collects the values CreateReport writes into one report sheet. Unit tabs that name the same
    ''' report sheet share one instance, so a later tab's values replace an earlier tab's.
    ''' </summary>
    Friend Class PerformanceReportData
        Public Enum CellsToPopulate
            ReportPeriodStart
            ReportPeriodEnd
            TotalSourceOperatingTime
            MonitoringSystemOperatingTime
            ExcessEmissionCount
            NonExcludableExcessEmissionCount
        End Enum

        ''' <summary>
        ''' Only cells that were set have an entry.
        ''' </summary>
        Private mCellData As New Dictionary(Of CellsToPopulate, Object)

        ''' <summary>
        ''' Returns Nothing for a cell never set, which CreateReport uses to skip writing it;
        ''' setting adds a new entry or replaces the old value.
        ''' </summary>
        Default Public Property CellData(ByVal i As CellsToPopulate) As Object
            Get
                If mCellData.ContainsKey(i) Then Return mCellData(i)
                Return Nothing
            End Get

            Set(ByVal value As Object)
                If mCellData.ContainsKey(i) Then
                    mCellData(i) = value
                Else
                    mCellData.Add(i, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Fixed A1-style template address for each value, e.g. ExcessEmissionCount goes to C23; an
        ''' unmapped value gives an empty string.
        ''' </summary>
        Public ReadOnly Property CellLocation(ByVal i As CellsToPopulate) As String
            Get
                Select Case i
                    Case CellsToPopulate.ReportPeriodStart
                        Return "C6"
                    Case CellsToPopulate.ReportPeriodEnd
                        Return "F6"
                    Case CellsToPopulate.ExcessEmissionCount
                        Return "C23"
                    Case CellsToPopulate.NonExcludableExcessEmissionCount
                        Return "C30"
                    Case CellsToPopulate.MonitoringSystemOperatingTime
                        Return "D21"
                    Case CellsToPopulate.TotalSourceOperatingTime
                        Return "D20"
                    Case Else
                        Return ""
                End Select

            End Get
        End Property

    End Class

    Private Enum OccurrenceTypeEnum
        Exceed = 3
        Downtime = 4
    End Enum

#Region "Member Variables"
    ''' <summary>
    ''' When True, the failure message boxes in frmMain_Load and CreateReport are skipped; failures
    ''' still show through CreateReport's return value and the raised messages.
    ''' </summary>
    Private mSuppressMsgBox As Boolean
    Private mMessageWindow As MessageWindow

    ''' <summary>
    ''' Engine wrapper set up for the chosen DAHS in frmMain_Load. CreateReport needs it for
    ''' operating times, occurrences and report files, and FormClosing tears it down.
    ''' </summary>
    Private mREWrapper As RGEngWrapper
    Private mSSWrapper As Lantarel.Common.CedarAxBridge.StringServerWrapper

    ''' <summary>
    ''' Unit parameter per unit number from GetPIDUnitNumber; only units with downtime or exceedance
    ''' parameters remain, and each of those gets a tab.
    ''' </summary>
    Private mdicUnitParams As Dictionary(Of Integer, ParamInfo)
    ''' <summary>
    ''' All downtime parameters per unit number; frmMain_Load gives a tab only the first one.
    ''' </summary>
    Private mdicDowntimeParams As Dictionary(Of Integer, List(Of ParamInfo))
    ''' <summary>
    ''' All exceedance parameters per unit number; frmMain_Load gives a tab only the first one.
    ''' </summary>
    Private mdicExceedParams As Dictionary(Of Integer, List(Of ParamInfo))
    Private mlstQuarterlyReports As List(Of ConfiguredReportItem)

    Private mQuarterStart As DateTime
    ''' <summary>
    ''' Last template path that opened as a workbook; the template text box falls back to it when a
    ''' new path fails.
    ''' </summary>
    Private mSourceTemplateFileName As String
    Private mDestinationFileName As String
    ''' <summary>
    ''' Sheet names in workbook order, or Nothing after a template fails to open.
    ''' </summary>
    Private mWorkSheetNames As List(Of String)

#End Region
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        ' Add any initialization after the InitializeComponent() call.
        Dim lic As New Aspose.Cells.License()
        ' The license is applied before any Workbook is created here or in the handlers.
        lic.SetLicense("Aspose.Cells.lic")

        Dim dtToday As DateTime
        InitializeComponent()
        dtToday = Now

        cmbQTR.Items.Clear()
        cmbQTR.Items.Add("Qtr 1")
        cmbQTR.Items.Add("Qtr 2")
        cmbQTR.Items.Add("Qtr 3")
        cmbQTR.Items.Add("Qtr 4")

        Dim yr As Integer
        yr = dtToday.Year
        cmbYYYY.Items.Clear()
        cmbYYYY.Items.Add(CStr(yr))
        cmbYYYY.Items.Add(CStr(yr - 1))
        cmbYYYY.Items.Add(CStr(yr - 2))

        ' Defaults to the last finished quarter. From January to March that is Qtr 4 of the
        ' previous year (year index 1); otherwise it is the previous quarter of this year, e.g. in
        ' May, Qtr 1 of the current year.
        Select Case dtToday.Month
            Case 1, 2, 3
                cmbQTR.SelectedIndex = 3
                cmbYYYY.SelectedIndex = 1
            Case 4, 5, 6
                cmbQTR.SelectedIndex = 0
                cmbYYYY.SelectedIndex = 0
            Case 7, 8, 9
                cmbQTR.SelectedIndex = 1
                cmbYYYY.SelectedIndex = 0
            Case 10, 11, 12
                cmbQTR.SelectedIndex = 2
                cmbYYYY.SelectedIndex = 0

        End Select
        mSourceTemplateFileName = ""
        mDestinationFileName = ""

        cmdAddTab.Enabled = False
        cmdDeleteTab.Enabled = False
        ChangeDAHSToolStripMenuItem.Enabled = False
        AboutToolStripMenuItem.Visible = False
        TechnicalSupportToolStripMenuItem.Visible = False

        AddHandler Me.Load, AddressOf frmMain_Load
        AddHandler Me.FormClosing, AddressOf frmMain_FormClosing
    End Sub

    ''' <summary>
    ''' Connects to the data system and builds the unit tabs. Any exception from the wrapper setup
    ''' or SetParamDictionaries is raised as a message rather than thrown. If the unit dictionary
    ''' was never built, report creation is disabled and no unit tabs are added.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        mMessageWindow = New MessageWindow
        ' Routes raised messages to the message window, which must exist before the wrapper calls
        ' below can report errors.
        AddHandler MessageRaising.LantarelMessage, AddressOf mMessageWindow.AddCalranexEventMessage

        ' Stays 0 unless GetDahsIDFromUser fills it; that value is passed to SetupDAHS as is.
        Dim dahsID As Integer = 0
        Try
            mSSWrapper = New Lantarel.Common.CedarAxBridge.StringServerWrapper(Lantarel.Common.CedarAxBridge.COMWrapperVersion.Cedar5Wrapper)
            If mSSWrapper.SetupIsOK Then mSSWrapper.GetDahsIDFromUser(0, dahsID)
            mREWrapper = New RGEngWrapper
            ' The parameter dictionaries are only built when DAHS setup succeeds; otherwise
            ' mdicUnitParams stays Nothing and the check below stops loading.
            If mREWrapper.SetupDAHS(dahsID) Then SetParamDictionaries()
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "LANNELIA-0013", ex.Message)
        End Try
        If mdicUnitParams Is Nothing Then
            cmdCreate.Enabled = False
            If Not mSuppressMsgBox Then MsgBox("Unable to load CeDAR.", MsgBoxStyle.Critical)
            Return
        End If

        ' The unit tabs go before the facility tab, which CreateReport expects last.
        For Each unit As Integer In mdicUnitParams.Keys
            Dim tp As TabPage = NewUnitTabPage(unit)
            Dim cpp As ctrlParameterPerfomance = CType(tp.Controls(0), ctrlParameterPerfomance)
            ' A unit lacking downtime or exceedance parameters leaves that PID unset on its tab,
            ' and CreateReport then skips that part for the tab.
            If mdicDowntimeParams.ContainsKey(unit) Then cpp.DowntimePID = mdicDowntimeParams(unit)(0).ParamID
            If mdicExceedParams.ContainsKey(unit) Then cpp.ExceedencePID = mdicExceedParams(unit)(0).ParamID
            ' Inserting at Count - 1 keeps the facility tab last; with two units the tabs end up
            ' unit, unit, facility.
            tbcUnits.TabPages.Insert(tbcUnits.TabPages.Count - 1, tp)
        Next
        ' Mono shows the facility page under the first tab after the inserts until the selection
        ' changes.
        tbcUnits.SelectedTab = tbpFacility
        tbcUnits.SelectedIndex = 0
        ctrlImports.SetDisplayedReportList(mlstQuarterlyReports)
    End Sub

    ''' <summary>
    ''' Unhooks the message handler before closing the window so later messages don't reach a closed
    ''' form. It then tears down the engine only if its setup succeeded, and disposes the
    ''' string-server wrapper.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If mMessageWindow IsNot Nothing Then
            RemoveHandler MessageRaising.LantarelMessage, AddressOf mMessageWindow.AddCalranexEventMessage
            mMessageWindow.Close()
        End If
        Try
            If mREWrapper IsNot Nothing AndAlso mREWrapper.SetupIsOK Then mREWrapper.TearDown()
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "LANNELIA-0015", ex.Message)
        End Try
        If mSSWrapper IsNot Nothing Then mSSWrapper.Dispose()
    End Sub

    ''' <summary>
    ''' Turns the quarter and year combos into the quarter's first day, e.g. Qtr 3 with year yr
    ''' gives July 1 of yr. The quarter text is compared upper-cased. A year that doesn't parse or
    ''' isn't positive, or a quarter text outside the four, gives Nothing, which CreateReport treats
    ''' as an invalid period.
    ''' </summary>
    Private Function GetQuarterStart() As Nullable(Of DateTime)
        Dim rtn As Nullable(Of DateTime)
        rtn = Nothing

        Dim yr As Integer = -1
        Dim qtr As String = cmbQTR.Text.ToUpper()
        If Integer.TryParse(cmbYYYY.Text, yr) AndAlso yr > 0 Then
            If qtr = "QTR 1" Then
                rtn = New DateTime(yr, 1, 1)
            ElseIf qtr = "QTR 2" Then
                rtn = New DateTime(yr, 4, 1)
            ElseIf qtr = "QTR 3" Then
                rtn = New DateTime(yr, 7, 1)
            ElseIf qtr = "QTR 4" Then
                rtn = New DateTime(yr, 10, 1)
            End If
        End If

        Return rtn
    End Function
    ''' <summary>
    ''' Groups the engine's parameters by unit number. Unit parameters use Add, so two with the same
    ''' unit number throw to the caller. Downtime and exceedance parameters are appended to per-unit
    ''' lists created on first use. Units with neither kind are then removed, and the quarterly
    ''' report list is loaded last.
    ''' </summary>
    Private Sub SetParamDictionaries()
        ' Without an engine, every collection is set to Nothing, which frmMain_Load treats as a
        ' failed load.
        If mREWrapper Is Nothing Then
            mdicUnitParams = Nothing
            mdicDowntimeParams = Nothing
            mdicExceedParams = Nothing
            mlstQuarterlyReports = Nothing
            Return
        End If

        Dim unit As Integer = 0
        Dim lstParams As List(Of ParamInfo) = Nothing
        Dim lstUnitsToDrop As List(Of Integer) = Nothing

        mdicUnitParams = New Dictionary(Of Integer, ParamInfo)
        mdicDowntimeParams = New Dictionary(Of Integer, List(Of ParamInfo))
        mdicExceedParams = New Dictionary(Of Integer, List(Of ParamInfo))

        lstParams = mREWrapper.GetUnitParameters()
        For Each pi As ParamInfo In lstParams
            unit = GetPIDUnitNumber(pi.ParamID)
            mdicUnitParams.Add(unit, pi)
        Next

        lstParams = mREWrapper.GetDowntimeParameters()
        For Each pi As ParamInfo In lstParams
            unit = GetPIDUnitNumber(pi.ParamID)
            If mdicDowntimeParams IsNot Nothing Then
                If Not mdicDowntimeParams.ContainsKey(unit) Then
                    mdicDowntimeParams.Add(unit, New List(Of ParamInfo))
                End If
                mdicDowntimeParams(unit).Add(pi)
            End If
        Next

        lstParams = mREWrapper.GetExceedenceParameters()
        For Each pi As ParamInfo In lstParams
            unit = GetPIDUnitNumber(pi.ParamID)
            If mdicExceedParams IsNot Nothing Then
                If Not mdicExceedParams.ContainsKey(unit) Then
                    mdicExceedParams.Add(unit, New List(Of ParamInfo))
                End If
                mdicExceedParams(unit).Add(pi)
            End If
        Next

        ' Units to drop are gathered first because removing from mdicUnitParams while enumerating
        ' its Keys would throw.
        lstUnitsToDrop = New List(Of Integer)
        For Each unitid As Integer In mdicUnitParams.Keys
            If Not mdicDowntimeParams.ContainsKey(unitid) AndAlso Not mdicExceedParams.ContainsKey(unitid) Then
                lstUnitsToDrop.Add(unitid)
            End If
        Next

        For Each unitid As Integer In lstUnitsToDrop
            mdicUnitParams.Remove(unitid)
        Next
        mlstQuarterlyReports = mREWrapper.GetQuarterReports()
    End Sub
    ''' <summary>
    ''' Records sheet names in workbook order; txtTemplate_Validated relies on this index order to
    ''' pair sheets with tabs.
    ''' </summary>
    Private Sub SetWorkSheetList(ByVal wrkBook As Aspose.Cells.Workbook)
        If wrkBook Is Nothing Then
            mWorkSheetNames = Nothing
            Return
        End If

        mWorkSheetNames = New List(Of String)
        For Each sheet As Aspose.Cells.Worksheet In wrkBook.Worksheets
            mWorkSheetNames.Add(sheet.Name)
        Next
    End Sub
    ''' <summary>
    ''' The unit number is the PID's integer quotient by 100000000, e.g. 312345678 gives 3.
    ''' </summary>
    Private Function GetPIDUnitNumber(ByVal pid As Integer) As Integer
        Return pid \ 100000000
    End Function

    ''' <summary>
    ''' Moves a PID to another unit by adding whole multiples of 100000000 and keeping the
    ''' remainder: 112345678 with increment 2 gives 312345678. Nothing stays Nothing.
    ''' </summary>
    Private Function IncrementUnit(ByVal pid As Integer?, ByVal unitIncrement As Integer) As Integer?
        If pid IsNot Nothing Then
            Return pid + unitIncrement * 100000000
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The control is the tab's only child, at index 0, where the load, template and report code
    ''' look for it. Tag keeps the unit number, and the tab text is the unit parameter's name.
    ''' </summary>
    Private Function NewUnitTabPage(ByVal unitNumber As Integer) As TabPage
        Dim pp As New ctrlParameterPerfomance
        pp.Location = New Point(0, 0)

        Dim tp As New TabPage(mdicUnitParams(unitNumber).ParamName)
        tp.Controls.Add(pp)
        tp.Tag = unitNumber
        Return tp
    End Function

    Private Sub cmdDestinationBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDestinationBrowse.Click
        SaveFileDialog1.FileName = mDestinationFileName
        ' Any result other than Cancel takes the chosen name; typing in the text box updates the
        ' same field when it validates.
        If SaveFileDialog1.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            txtDestination.Text = SaveFileDialog1.FileName
            mDestinationFileName = txtDestination.Text
        End If
    End Sub

    Private Sub txtDestination_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDestination.Validated
        mDestinationFileName = txtDestination.Text
    End Sub

    Private Sub cmdTemplateBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTemplateBrowse.Click
        OpenFileDialog1.FileName = mSourceTemplateFileName
        If OpenFileDialog1.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            txtTemplate.Text = OpenFileDialog1.FileName

            ' Setting Text in code raises no validation events, so both handlers are run here by
            ' hand; Validated only runs when Validating did not cancel.
            Dim ce As New System.ComponentModel.CancelEventArgs
            txtTemplate_Validating(txtTemplate, ce)
            If Not ce.Cancel Then txtTemplate_Validated(txtTemplate, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Reopens the template, refreshes the sheet list, and gives every tab its default sheets. Unit
    ''' tab i gets report sheet 2i and attachment sheet 2i+1 when they exist, e.g. tab 1 gets sheets
    ''' 2 and 3. The facility tab gets the last sheet as its attachment sheet. A path that fails to
    ''' open restores the last good one.
    ''' </summary>
    Private Sub txtTemplate_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTemplate.Validated
        Dim wrkbk As Aspose.Cells.Workbook = Nothing

        If FileIO.FileSystem.FileExists(txtTemplate.Text) Then
            Try
                wrkbk = New Aspose.Cells.Workbook(txtTemplate.Text)
            Catch ex As Exception
                wrkbk = Nothing
            End Try
        End If

        SetWorkSheetList(wrkbk)

        If wrkbk IsNot Nothing Then
            mSourceTemplateFileName = txtTemplate.Text

            Dim tc As Object
            For tabIndex As Integer = 0 To tbcUnits.TabPages.Count - 1
                tc = tbcUnits.TabPages(tabIndex).Controls.Item(0)
                If TypeOf (tc) Is ctrlParameterPerfomance Then
                    Dim cpp As ctrlParameterPerfomance = TryCast(tc, ctrlParameterPerfomance)
                    If cpp IsNot Nothing Then
                        Dim sheetIndex As Integer = 0
                        cpp.SetReportSheets(mWorkSheetNames)
                        sheetIndex = tabIndex * 2
                        If mWorkSheetNames.Count > sheetIndex Then
                            cpp.ReportSheet = mWorkSheetNames(sheetIndex)
                        End If
                        cpp.SetAttachementSheets(mWorkSheetNames)
                        sheetIndex = tabIndex * 2 + 1
                        If mWorkSheetNames.Count > sheetIndex Then
                            cpp.AttachmentSheet = mWorkSheetNames(sheetIndex)
                        End If
                    End If
                ElseIf TypeOf (tc) Is ctrlReportImports Then
                    Dim cri As ctrlReportImports = TryCast(tc, ctrlReportImports)
                    If cri IsNot Nothing Then
                        cri.SetAttachmentSheetList(mWorkSheetNames)
                        cri.AttachmentSheet = mWorkSheetNames(mWorkSheetNames.Count - 1)
                    End If
                End If
            Next
        Else
            txtTemplate.Text = mSourceTemplateFileName
        End If
    End Sub

    ''' <summary>
    ''' Rejects a path that is missing or won't open as a workbook: it shows a warning, cancels so
    ''' focus stays on the box, and puts back the last accepted template path.
    ''' </summary>
    Private Sub txtTemplate_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTemplate.Validating
        Dim wrkbk As Aspose.Cells.Workbook = Nothing

        If FileIO.FileSystem.FileExists(txtTemplate.Text) Then
            Try
                wrkbk = New Aspose.Cells.Workbook(txtTemplate.Text)
            Catch ex As Exception
                wrkbk = Nothing
            End Try
        End If

        If wrkbk Is Nothing Then
            MsgBox("Invalid Excel Template", MsgBoxStyle.Exclamation)
            e.Cancel = True
            txtTemplate.Text = mSourceTemplateFileName
        End If
        wrkbk = Nothing
    End Sub


    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the progress form and runs CreateReport on the UI thread, closing the form before
    ''' reporting a failure.
    ''' </summary>
    Private Sub cmdCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreate.Click
        Dim prgrss As New frmProgress
        prgrss.UpdateProgress(0, 100, "")
        prgrss.Visible = True

        Dim reportCreated As Boolean = CreateReport(prgrss)

        prgrss.Close()
        If Not reportCreated Then
            MsgBox("Error in creating report")
        End If
    End Sub

    ''' <summary>
    ''' Returns False at the first failed precondition: template missing, destination already
    ''' present, copy or open failing, or no valid quarter. After that, failures only set rtn to
    ''' False and work continues. One bad tab or attachment doesn't stop the rest, and the workbook
    ''' is still saved.
    ''' </summary>
    Private Function CreateReport(ByVal prgrss As IProgress) As Boolean
        Dim rtn As Boolean = True
        Dim currProgress As Integer = 0

        If rtn AndAlso Not FileIO.FileSystem.FileExists(mSourceTemplateFileName) Then rtn = False
        If Not rtn Then
            If Not mSuppressMsgBox Then MsgBox("Template not found.")
            Return rtn
        End If
        ' An existing destination file is never overwritten.
        If rtn AndAlso FileIO.FileSystem.FileExists(mDestinationFileName) Then rtn = False
        If Not rtn Then
            If Not mSuppressMsgBox Then MsgBox("Cannot copy to destination file")
            Return rtn
        End If

        If prgrss IsNot Nothing Then prgrss.UpdateProgress(currProgress, 100, String.Format("Copying template {0}", mSourceTemplateFileName))
        currProgress = 10

        Try
            ' The workbook is opened from the copy, so the template file itself is left unchanged.
            FileIO.FileSystem.CopyFile(mSourceTemplateFileName, mDestinationFileName)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.ERROR, "LANNELIA-0020", ex.Message)
            rtn = False
        End Try
        If Not rtn Then
            If Not mSuppressMsgBox Then MsgBox("Error copying template.")
            Return rtn
        End If

        Dim wrkbk As Aspose.Cells.Workbook = Nothing
        Dim wrksht As Aspose.Cells.Worksheet = Nothing
        Try
            wrkbk = New Aspose.Cells.Workbook(mDestinationFileName)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.ERROR, "LANNELIA-0021", ex.Message)
            wrkbk = Nothing
        End Try
        rtn = wrkbk IsNot Nothing
        If Not rtn Then
            If Not mSuppressMsgBox Then MsgBox("Error opening Excel file.")
            Return rtn
        End If

        Dim qtrStrt As Nullable(Of DateTime) = GetQuarterStart()
        rtn = qtrStrt IsNot Nothing
        If Not rtn Then
            If Not mSuppressMsgBox Then MsgBox("Invalid report period.")
            Return rtn
        End If

        Dim currFile As String

        Dim dicSheetAttch As New Dictionary(Of String, Dictionary(Of String, String)) 'Of Sheet Name, Dictionary of filesname and Displaynames
        Dim dicPsheet As New Dictionary(Of String, PerformanceReportData) 'Of Sheet Name, PerformanceReportData to be input in the final spreadsheet
        Dim pdata As PerformanceReportData = Nothing
        Dim dicAttch As Dictionary(Of String, String) = Nothing
        Dim currSheet As String = ""
        Dim currAttchSheet As String = ""

        Dim currTab As TabPage = Nothing
        Dim cpp As ctrlParameterPerfomance
        Dim cri As ctrlReportImports

        currFile = ""
        currSheet = ""
        cpp = Nothing
        cri = Nothing
        currProgress = 0
        ' Count - 2 stops before the last tab, the facility tab handled below; any other tab
        ' without a ctrlParameterPerfomance marks the report failed.
        For tabIndex As Integer = 0 To tbcUnits.TabPages.Count - 2
            currTab = tbcUnits.TabPages.Item(tabIndex)
            cpp = TryCast(currTab.Controls(0), ctrlParameterPerfomance)
            If cpp IsNot Nothing Then
                currAttchSheet = cpp.AttachmentSheet
                If Not String.IsNullOrEmpty(currAttchSheet) Then
                    ' Tabs naming the same attachment sheet share one dictionary, so their
                    ' attachments are embedded together on that sheet.
                    If dicSheetAttch.ContainsKey(currAttchSheet) Then
                        dicAttch = dicSheetAttch(currAttchSheet)
                    Else
                        dicAttch = New Dictionary(Of String, String)
                        dicSheetAttch.Add(currAttchSheet, dicAttch)
                    End If
                Else
                    dicAttch = Nothing
                End If
                If dicAttch IsNot Nothing Then
                    If cpp.DowntimePID IsNot Nothing Then
                        ' Only the file-name part of a new temp file name is kept. The report is
                        ' made under that name relative to the working directory, and embedding
                        ' and cleanup use the same name.
                        currFile = FileIO.FileSystem.GetName(FileIO.FileSystem.GetTempFileName())
                        If prgrss IsNot Nothing Then prgrss.UpdateProgress(currProgress, 100, String.Format("Creating {0} downtime attachment.", currAttchSheet))
                        ' Integer step that spreads 60 points over three steps per tab, e.g. 3
                        ' tabs give 60 \ 9 = 6.
                        currProgress += 60 \ (tbcUnits.TabPages.Count * 3)
                        ' And, not AndAlso, so the report is still made after an earlier failure.
                        rtn = rtn And mREWrapper.MakeOccurrenceReport(cpp.DowntimePID.Value, RGEngWrapper.OccurrenceTypeEnum.Downtime, currFile, qtrStrt.Value)
                        ' The key is the report's file name; the value is the caption drawn above
                        ' its embedded icon.
                        dicAttch.Add(currFile, "Downtime Report")
                    End If

                    If cpp.ExceedencePID IsNot Nothing Then
                        currFile = FileIO.FileSystem.GetName(FileIO.FileSystem.GetTempFileName())
                        If prgrss IsNot Nothing Then prgrss.UpdateProgress(currProgress, 100, String.Format("Creating {0} excursion attachment.", currAttchSheet))
                        currProgress += 60 \ (tbcUnits.TabPages.Count * 3)
                        rtn = rtn And mREWrapper.MakeOccurrenceReport(cpp.ExceedencePID.Value, RGEngWrapper.OccurrenceTypeEnum.Exceed, currFile, qtrStrt.Value)
                        dicAttch.Add(currFile, "Exceedence Report")
                    End If
                End If

                currSheet = cpp.ReportSheet
                If Not String.IsNullOrEmpty(currSheet) Then
                    If dicPsheet.ContainsKey(currSheet) Then
                        pdata = dicPsheet(currSheet)
                    Else
                        pdata = New PerformanceReportData
                        dicPsheet.Add(currSheet, pdata)
                    End If
                Else
                    pdata = Nothing
                End If
                If pdata IsNot Nothing Then
                    If prgrss IsNot Nothing Then prgrss.UpdateProgress(currProgress, 100, String.Format("Calculating {0} data.", currSheet))
                    currProgress += 60 \ (tbcUnits.TabPages.Count * 3)

                    pdata.CellData(PerformanceReportData.CellsToPopulate.ReportPeriodStart) = qtrStrt.Value
                    ' Last day of the quarter: three months on, less one day, e.g. April 1 gives
                    ' June 30.
                    pdata.CellData(PerformanceReportData.CellsToPopulate.ReportPeriodEnd) = qtrStrt.Value.AddMonths(3).AddDays(-1)
                    If cpp.DowntimePID IsNot Nothing Then
                        Dim tmOperating As Nullable(Of Single) = mREWrapper.GetOpTime(cpp.DowntimePID.Value, CType(qtrStrt, DateTime))
                        Dim lstOcc As RGEngWrapper.OccList = mREWrapper.GetOccurrences(cpp.DowntimePID.Value, RGEngWrapper.OccurrenceTypeEnum.Downtime, qtrStrt.Value)
                        ' Missing operating time or a missing downtime list fails the report but
                        ' keeps the cells already set on this sheet.
                        If tmOperating IsNot Nothing Then
                            pdata.CellData(PerformanceReportData.CellsToPopulate.TotalSourceOperatingTime) = tmOperating.Value
                            If lstOcc IsNot Nothing Then
                                ' Monitoring time is operating hours less the downtime occurrences
                                ' converted to hours, rounded to two places. E.g. 2000 hours with
                                ' 12 occurrences of 900 seconds gives 2000 - 3 = 1997.
                                pdata.CellData(PerformanceReportData.CellsToPopulate.MonitoringSystemOperatingTime) = Math.Round(tmOperating.Value - (lstOcc.Count * (lstOcc.SecondsInterval / 3600)), 2, MidpointRounding.AwayFromZero)
                            Else
                                rtn = False
                            End If
                        Else
                            rtn = False
                        End If
                    End If

                    If cpp.ExceedencePID IsNot Nothing Then
                        Dim lstOcc As RGEngWrapper.OccList = mREWrapper.GetOccurrences(cpp.ExceedencePID.Value, RGEngWrapper.OccurrenceTypeEnum.Exceed, qtrStrt.Value)
                        If lstOcc IsNot Nothing Then
                            pdata.CellData(PerformanceReportData.CellsToPopulate.ExcessEmissionCount) = lstOcc.Count
                            ' The non-excludable count is the total less the excludable ones, e.g.
                            ' 10 occurrences with 4 excludable gives 6.
                            pdata.CellData(PerformanceReportData.CellsToPopulate.NonExcludableExcessEmissionCount) = lstOcc.Count - lstOcc.ExcludableCount
                        Else
                            rtn = False
                        End If
                    End If
                End If
            Else
                rtn = False
            End If
        Next

        ' The facility tab is taken to be last; its checked reports become attachments on its
        ' attachment sheet.
        currTab = tbcUnits.TabPages.Item(tbcUnits.TabPages.Count - 1)
        cri = TryCast(currTab.Controls(0), ctrlReportImports)
        If cri IsNot Nothing Then
            currAttchSheet = cri.AttachmentSheet
            If Not String.IsNullOrEmpty(currAttchSheet) Then
                If dicSheetAttch.ContainsKey(currAttchSheet) Then
                    dicAttch = dicSheetAttch(currAttchSheet)
                Else
                    dicAttch = New Dictionary(Of String, String)
                    dicSheetAttch.Add(currAttchSheet, dicAttch)
                End If
            Else
                dicAttch = Nothing
            End If

            If dicAttch IsNot Nothing Then
                Dim lstRptIDs As List(Of Integer) = cri.GetCheckedReportIDs()
                If lstRptIDs IsNot Nothing Then
                    If prgrss IsNot Nothing Then prgrss.UpdateProgress(currProgress, 100, String.Format("Creating {0} attachments.", currAttchSheet))
                    currProgress = 90
                    For Each rid As Integer In lstRptIDs
                        currFile = FileIO.FileSystem.GetName(FileIO.FileSystem.GetTempFileName())
                        ' Each checked report gets its own temp name; And keeps the loop making
                        ' reports after a failure.
                        rtn = rtn And mREWrapper.MakeQuarterlyReport(rid, currFile, CType(qtrStrt, DateTime))
                        dicAttch.Add(currFile, "Quarterly Report")
                    Next
                End If
            End If
        Else
            rtn = False
        End If

        ' Writes each sheet's collected values. A sheet that can't be fetched is skipped, and a
        ' lookup that throws also fails the report.
        For Each sheet As String In dicPsheet.Keys
            pdata = dicPsheet(sheet)
            Try
                wrksht = wrkbk.Worksheets(sheet)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.ERROR, "LANNELIA-0022", ex.Message)
                wrksht = Nothing
                rtn = False
            End Try
            If wrksht IsNot Nothing Then
                Dim cellLoc As String = ""
                Dim cellRowIndex As Integer = 1
                Dim cellColIndex As Integer = 1

                ' Walks every enum value, writing only the values that were set.
                For Each cell As PerformanceReportData.CellsToPopulate In System.Enum.GetValues(GetType(PerformanceReportData.CellsToPopulate))
                    If pdata.CellData(cell) IsNot Nothing Then
                        cellLoc = pdata.CellLocation(cell)

                        If Not String.IsNullOrEmpty(cellLoc) Then
                            ' Converts the A1 address to zero-based indices, e.g. C6 gives row 5,
                            ' column 2.
                            Aspose.Cells.CellsHelper.CellNameToIndex(cellLoc, cellRowIndex, cellColIndex)
                        End If

                        wrksht.Cells.Item(cellRowIndex, cellColIndex).Value = pdata.CellData(cell)
                    End If
                Next
            End If
        Next

        If prgrss IsNot Nothing Then prgrss.UpdateProgress(currProgress, 100, "Embedding attachments.")
        currProgress = 95
        Dim bm As Drawing.Bitmap, bmBase As Drawing.Bitmap
        Dim msIcon As IO.MemoryStream
        Dim baIcon As Byte()
        Dim fsPDF As IO.FileStream 'create a stream object


        Dim btData As Byte()
        Dim oleIndex As Integer
        Dim grphc As Drawing.Graphics
        Dim oSize As SizeF
        Dim fnt As Font
        Dim ImageHeight As Integer
        Dim ImageWidth As Integer

        ' Embeds each sheet's report files as OLE objects, one per file. It starts at row index 1,
        ' column index 1 and steps one row down and one column right each time, so the objects
        ' cascade.
        For Each sheet As String In dicSheetAttch.Keys
            dicAttch = dicSheetAttch(sheet)

            Try
                wrksht = wrkbk.Worksheets(sheet)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.ERROR, "LANNELIA-0023", ex.Message)
                wrksht = Nothing
                rtn = False
            End Try

            Dim intRow As Integer = 1
            Dim intCol As Integer = 1
            If wrksht IsNot Nothing Then
                For Each f As String In dicAttch.Keys
                    If FileIO.FileSystem.FileExists(f) Then
                        fsPDF = File.OpenRead(f)
                        ' Reads the whole file into btData, which becomes the OLE object's data,
                        ' so the file itself can be deleted after saving.
                        ReDim btData(CInt(fsPDF.Length) - 1)
                        fsPDF.Read(btData, 0, CInt(fsPDF.Length))
                        fsPDF.Close()

                        msIcon = New IO.MemoryStream
                        ' The preview image is the pdf2 resource bitmap below its caption in
                        ' Tahoma 20. Height is caption plus bitmap, width the larger of the two,
                        ' and the bitmap is centered; a 300-wide caption over a 100-wide bitmap
                        ' puts it at x = 100.
                        bmBase = New Drawing.Bitmap(My.Resources.pdf2)
                        grphc = Graphics.FromImage(bmBase)
                        fnt = New Font("Tahoma", 20)
                        oSize = grphc.MeasureString(dicAttch(f), fnt)
                        ImageHeight = CInt(oSize.Height + bmBase.Height)
                        ImageWidth = CInt(oSize.Width)
                        If bmBase.Width > ImageWidth Then ImageWidth = bmBase.Width
                        bm = New Drawing.Bitmap(ImageWidth, ImageHeight)
                        grphc = Graphics.FromImage(bm)
                        grphc.DrawString(dicAttch(f), fnt, Brushes.White, 0, 0)
                        grphc = Graphics.FromImage(bm)
                        grphc.DrawImage(bmBase, New Point(((ImageWidth - bmBase.Width) \ 2), CInt(oSize.Height)))
                        ' The preview is stored as JPEG bytes and passed to OleObjects.Add, whose
                        ' size comes from the composed bitmap.
                        bm.Save(msIcon, Drawing.Imaging.ImageFormat.Jpeg)
                        baIcon = msIcon.ToArray

                        msIcon.Close()
                        oleIndex = wrksht.OleObjects.Add(intRow, intCol, bm.Height, bm.Width, baIcon)
                        wrksht.OleObjects(oleIndex).ObjectData = btData
                        wrksht.OleObjects(oleIndex).DisplayAsIcon = False
                        wrksht.OleObjects(oleIndex).FileFormatType = Aspose.Cells.FileFormatType.Pdf
                        ' Z order follows the same counter as the row.
                        wrksht.OleObjects(oleIndex).ZOrderPosition = intRow
                        intRow += 1
                        intCol += 1
                    Else
                        ' A listed attachment whose file is missing fails the report, but the
                        ' others are still embedded.
                        rtn = False
                    End If
                Next
            End If
        Next

        Try
            ' Saves over the destination copy; a failure raises two messages and fails the report.
            wrkbk.Save(mDestinationFileName)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.ERROR, "LANNELIA-0024", ex.Message)
            MessageRaising.RaiseMessage(SeverityLevel.ERROR, "LANNELIA-0014", ex.Message)

            rtn = False
        End Try

        If prgrss IsNot Nothing Then prgrss.UpdateProgress(currProgress, 100, "Completing Report.")
        currProgress = 100
        ' Temp report files are deleted only after saving, since by then their bytes sit inside
        ' the workbook; a failed delete fails the report.
        For Each sheet As String In dicSheetAttch.Keys
            dicAttch = dicSheetAttch(sheet)
            For Each f As String In dicAttch.Keys
                If FileIO.FileSystem.FileExists(f) Then
                    Try
                        FileIO.FileSystem.DeleteFile(f)
                    Catch ex As Exception
                        MessageRaising.RaiseMessage(SeverityLevel.ERROR, "LANNELIA-0025", ex.Message)
                        rtn = False
                    End Try
                End If
            Next
        Next

        wrkbk = Nothing
        Return rtn
    End Function

    Private Sub cmdAddTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddTab.Click

    End Sub

    Private Sub cmdDeleteTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteTab.Click

    End Sub

    Private Sub ChangeDAHSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeDAHSToolStripMenuItem.Click

    End Sub


    Private Sub MessagesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MessagesToolStripMenuItem.Click
        ' Only makes the window created in frmMain_Load visible; before load it is Nothing and
        ' nothing happens.
        If mMessageWindow IsNot Nothing Then mMessageWindow.Visible = True
    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click

    End Sub

    Private Sub TechnicalSupportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TechnicalSupportToolStripMenuItem.Click

    End Sub
End Class
