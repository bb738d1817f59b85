' Hosts the main window of a desktop editor for a GHG XML report, held in one GHGWrapper model
' that every view reads and edits through its first FacilitySiteInformation entry. Task-panel
' clicks pass through ProcessMainTaskPanelClick, which first saves the open editor held in mISave
' and then hides every workspace control before showing the one chosen view. Import swaps in a
' freshly read wrapper and rebuilds the unit list. Add and remove keep the model's unit
' collections and the task panel's entries in step. Messages from the shared message-raising event
' go to a separate message window, marshalled onto the UI thread.
Imports System.Reflection
Imports Lantarel.BreezeGHG.XmlEggrt

Public Class MainForm

#Region "Members"

    ''' <summary>
    ''' The report model that every view works on. ResetAll and ImportGHGXmlFile replace it, and all
    ''' other code reads and changes it in place.
    ''' </summary>
    Private mGHGWrapper As GHGWrapper
    ''' <summary>
    ''' The editor whose edits are still unsaved, if there is one. It is set only when a view's
    ''' Setup succeeds, and it is saved and cleared at the start of the next task-panel action.
    ''' </summary>
    Private mISave As ISave
    ''' <summary>
    ''' One window per reference table (A1, C1, C2). Each is created lazily and created again after
    ''' the user closes it; see ShowTableA1.
    ''' </summary>
    Private mTableA1Form As Part98TableDisplayForm
    Private mTableC1Form As Part98TableDisplayForm
    Private mTableC2Form As Part98TableDisplayForm

    ''' <summary>
    ''' Created along with the form and never replaced, so the IsNot Nothing checks below only guard
    ''' against an unassigned field.
    ''' </summary>
    Private mMsgWindow As MessageWindow = New MessageWindow
    ''' <summary>
    ''' Set only while the facility-info view is being set up. While it is set,
    ''' ProcessMainTaskPanelClick ignores any nested call.
    ''' </summary>
    Private mPreventReentrant As Boolean

#End Region

#Region "Methods"

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' The handler is attached before ResetAll, so any message raised from this point on,
        ' including during the reset, reaches the message window.
        AddHandler Common.General.MessageRaising.LantarelMessage, AddressOf LantarelMessageEventHandler

        ResetAll()

    End Sub

    ''' <summary>
    ''' Returns the form to an empty report: a new wrapper with basic fields filled, no editor and a
    ''' blank workspace. Any pending editor is dropped without being saved.
    ''' </summary>
    Private Sub ResetAll()

        mISave = Nothing
        mGHGWrapper = GHGWrapper.GetNewGhgWrapperWithBasicFieldsCompleted()

        MakeAllWorkspaceControlsNotVisible()

        Me.TitlePanel1.Text = Nothing
        Me.TitlePanel1.Text2 = Nothing


    End Sub

#Region "Messages"

    ''' <summary>
    ''' Each delegate's signature matches one RaiseMsg overload, so AddressOf RaiseMsg binds to that
    ''' overload when the call is marshalled.
    ''' </summary>
    Private Delegate Sub RaiseMsgCallback1(ByVal msg As String)
    Private Delegate Sub RaiseMsgCallback2(ByVal msg As String, ByVal textColor As Color)

    ''' <summary>
    ''' Adds a line to the message window using its default colour. It can be called from any
    ''' thread.
    ''' </summary>
    Public Sub RaiseMsg(ByVal msg As String)

        ' On a worker thread the same overload is re-entered on the UI thread through Invoke,
        ' which blocks until the entry has been added.
        If Me.InvokeRequired Then

            Dim d As RaiseMsgCallback1
            d = New RaiseMsgCallback1(AddressOf RaiseMsg)
            Me.Invoke(d, New Object() {msg})

        Else

            If mMsgWindow IsNot Nothing Then
                mMsgWindow.AddEntry(msg)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Works like the overload above but passes a text colour through. The second delegate keeps
    ''' the colour argument when the call crosses threads.
    ''' </summary>
    Public Sub RaiseMsg(ByVal msg As String, ByVal textColor As Color)

        If Me.InvokeRequired Then

            Dim d As RaiseMsgCallback2
            d = New RaiseMsgCallback2(AddressOf RaiseMsg)
            Me.Invoke(d, New Object() {msg, textColor})

        Else

            If mMsgWindow IsNot Nothing Then
                mMsgWindow.AddEntry(msg, textColor)
            End If

        End If

    End Sub


    Public Sub ClearMsgWindow()

        If mMsgWindow IsNot Nothing Then mMsgWindow.ClearEntries()

    End Sub

    ''' <summary>
    ''' Shows the window without making it modal and raises it above other windows. Ctrl+M and other
    ''' callers can reopen it after it has been hidden.
    ''' </summary>
    Public Sub ShowMsgWindow()

        If mMsgWindow IsNot Nothing Then
            mMsgWindow.Show()
            mMsgWindow.BringToFront()
        End If

    End Sub

    Private Sub LantarelMessageEventHandler(ByVal sender As Object, ByVal e As Lantarel.Common.General.MessageEventArgs)

        With e
            ' Severities whose enum value is at or below Error are written in red, and all others
            ' use the default colour.
            If .Severity <= Common.General.SeverityLevel.Error Then
                RaiseMsg(.TextAndSeverity, Color.Red)
            Else
                RaiseMsg(.TextAndSeverity)
            End If
        End With

    End Sub

    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Handles only plain Ctrl+M. With Alt or Shift also held the key is left unhandled.
        If e.KeyCode = Keys.M AndAlso _
            e.Control AndAlso _
            Not e.Alt AndAlso _
            Not e.Shift Then
            e.Handled = True
            Me.ShowMsgWindow()
        End If
    End Sub


#End Region

#Region "MainTaskPanel"

    Private Sub MainTaskPanel1_ItemClick(ByVal sender As Object, ByVal e As MainTaskPanel.MainTaskPanelActionEventArgs) Handles MainTaskPanel1.ItemClick
        ProcessMainTaskPanelClick(e.Action, e.Text, e.UnitID)
    End Sub

    ''' <summary>
    ''' Carries out one task-panel action. Import, save and the table windows leave the workspace as
    ''' it is, while every other view hides the whole workspace, sets the title if text was given,
    ''' and docks its one control to fill the workspace.
    ''' </summary>
    Private Sub ProcessMainTaskPanelClick(ByVal action As MainTaskPanel.MainTaskPanelAction, ByVal titlePanelText As String, Optional ByVal unitID As String = Nothing)

        If mPreventReentrant Then Exit Sub

        ' The previous editor is saved before any action, so the model already holds its edits
        ' when the XML is viewed, saved to file or re-read below.
        If mISave IsNot Nothing Then
            mISave.Save()
            mISave = Nothing
        End If

        Select Case action

            Case MainTaskPanel.MainTaskPanelAction.ImportGHGXmlFile
                ImportGHGXmlFile()


            Case MainTaskPanel.MainTaskPanelAction.AddUnit
                AddNewUnit()

            Case MainTaskPanel.MainTaskPanelAction.FacilityInfo
                ' If Setup raises a click that comes back into this method, the guard makes that
                ' inner call return without doing anything.
                mPreventReentrant = True
                MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(titlePanelText) Then TitlePanel1.Text = titlePanelText

                ' Only the first facility site is ever shown. With no sites the workspace stays
                ' blank.
                If mGHGWrapper.GHG.FacilitySiteInformation.Count >= 1 Then
                    If SubpartAFacilityInfo1.Setup(mGHGWrapper.GHG.FacilitySiteInformation(0)) Then
                        SubpartAFacilityInfo1.Dock = DockStyle.Fill
                        SubpartAFacilityInfo1.Visible = True
                        mISave = SubpartAFacilityInfo1
                    End If
                End If
                mPreventReentrant = False

            Case MainTaskPanel.MainTaskPanelAction.GeneralReportInfo

                MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(titlePanelText) Then TitlePanel1.Text = titlePanelText

                If mGHGWrapper.GHG.FacilitySiteInformation.Count >= 1 Then

                    ' Unlike the facility editor, the report-info editor gets the whole GHG object
                    ' as well as the site.
                    If SubpartAReportInfo1.Setup(mGHGWrapper.GHG, mGHGWrapper.GHG.FacilitySiteInformation(0)) Then
                        SubpartAReportInfo1.Dock = DockStyle.Fill
                        SubpartAReportInfo1.Visible = True
                        mISave = SubpartAReportInfo1
                    End If

                End If

            Case MainTaskPanel.MainTaskPanelAction.ClickedUnit

                MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(titlePanelText) Then TitlePanel1.Text = titlePanelText

                ' The title is set before the lookup, so a unit that cannot be found still leaves
                ' its name showing above an empty workspace.
                ShowUnitData(unitID)


            Case MainTaskPanel.MainTaskPanelAction.ReportingNoticeFor2012

                MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(titlePanelText) Then TitlePanel1.Text = titlePanelText

                ReportYear2012Notice1.Dock = DockStyle.Fill
                ReportYear2012Notice1.Visible = True

            Case MainTaskPanel.MainTaskPanelAction.ReportingNoticeFor2013

                MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(titlePanelText) Then TitlePanel1.Text = titlePanelText

                ReportYear2013Notice1.Dock = DockStyle.Fill
                ReportYear2013Notice1.Visible = True

            Case MainTaskPanel.MainTaskPanelAction.SubpartDD
                MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(titlePanelText) Then TitlePanel1.Text = titlePanelText

                SubpartDD1.Dock = DockStyle.Fill
                SubpartDD1.Visible = True

            Case MainTaskPanel.MainTaskPanelAction.EmissionRollup

                MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(titlePanelText) Then TitlePanel1.Text = titlePanelText

                If mGHGWrapper.GHG.FacilitySiteInformation.Count >= 1 Then

                    ' The rollup view is not stored in mISave, so nothing is saved when the user
                    ' leaves it.
                    If EmissionsRollup1.Setup(mGHGWrapper.GHG.FacilitySiteInformation(0)) Then
                        EmissionsRollup1.Dock = DockStyle.Fill
                        EmissionsRollup1.Visible = True
                    End If

                End If


            Case MainTaskPanel.MainTaskPanelAction.CertificationStatement

                MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(titlePanelText) Then TitlePanel1.Text = titlePanelText

                TextViewer1.Dock = DockStyle.Fill
                ' The text is cleared first, so a report with no site shows an empty viewer rather
                ' than the previous text.
                TextViewer1.Text = Nothing
                TextViewer1.Visible = True

                If mGHGWrapper.GHG.FacilitySiteInformation.Count >= 1 Then
                    TextViewer1.Text = mGHGWrapper.GHG.FacilitySiteInformation(0).CertificationStatement
                End If

            Case MainTaskPanel.MainTaskPanelAction.ViewGHGXml
                MakeAllWorkspaceControlsNotVisible()
                If Not String.IsNullOrEmpty(titlePanelText) Then TitlePanel1.Text = titlePanelText

                TextViewer1.Dock = DockStyle.Fill
                TextViewer1.Visible = True
                ' The XML is produced from the model after the save at the top of this method, so
                ' it includes the edits from the editor that just closed.
                TextViewer1.Text = mGHGWrapper.GetXml()

            Case MainTaskPanel.MainTaskPanelAction.SaveGHGXmlToFile
                SaveGHGXmlFile()

            Case MainTaskPanel.MainTaskPanelAction.ViewTableA1
                ShowTableA1()

            Case MainTaskPanel.MainTaskPanelAction.ViewTableC1
                ShowTableC1()

            Case MainTaskPanel.MainTaskPanelAction.ViewTableC2
                ShowTableC2()

            Case MainTaskPanel.MainTaskPanelAction.BrowsePart98
                ' The link is opened through OpenURL, which reports failures as messages rather
                ' than throwing.
                OpenURL("http://ecfr.gpoaccess.gov/cgi/t/text/text-idx?c=ecfr&tpl=/ecfrbrowse/Title40/40cfr98_main_02.tpl")

            Case MainTaskPanel.MainTaskPanelAction.None

                MakeAllWorkspaceControlsNotVisible()
                ' Unlike the other branches, an empty title here clears the title text.
                If Not String.IsNullOrEmpty(titlePanelText) Then
                    TitlePanel1.Text = titlePanelText
                Else
                    TitlePanel1.Text = ""
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Loads a report file into a new wrapper. The current model is replaced only after the read
    ''' succeeds, so a failed read or a cancelled dialog leaves it untouched.
    ''' </summary>
    Private Sub ImportGHGXmlFile()

        Try

            'Confirm
            If mGHGWrapper IsNot Nothing Then
                ' Clicking No aborts the import. Closing the box any other way does not match No,
                ' so the import goes on.
                If MsgBox("Importing a GHG XML file will discard any unsaved changes you have made. Do you want to continue?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.Critical, My.Application.Info.ProductName) = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If

            If OpenFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

            Dim strFilePath As String = OpenFileDialog1.FileName
            Dim w As GHGWrapper

            'Load the file
            w = New GHGWrapper()
            ' A failed read is reported to the user, and mGHGWrapper still points to the old
            ' model.
            If Not w.ReadFromFile(strFilePath) Then
                MsgBox("The file could not be imported.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                Exit Sub
            End If

            'Check report year
            Dim intYear = DateTime.Now.Year - 1
            ' The year is offered for change only when the file has exactly one facility site. The
            ' target is the year before the current clock year: run in year N, a file whose start
            ' date falls in N-3 prompts "from N-3 to N-1".
            If w.GHG.FacilitySiteInformation.Count = 1 Then
                With w.GHG.FacilitySiteInformation(0)
                    If .StartDate.Year <> intYear Then
                        Dim msg = String.Format("The file has been imported.{0}{0}Change report year from {1} to {2}?", Environment.NewLine, .StartDate.Year, intYear)
                        If MsgBox(msg, MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.Critical, My.Application.Info.ProductName) = MsgBoxResult.Yes Then
                            w.ChangeReportYear(intYear)
                        End If
                    End If
                End With
            End If

            'Update plant codes from ORIS code
            w.UpdatePlantCodesFromORISCodes()

            'Remove existing unit names
            Me.MainTaskPanel1.RemoveAllUnits()

            'Extract all the unit names
            mGHGWrapper = w

            'Update
            ProcessMainTaskPanelClick(MainTaskPanel.MainTaskPanelAction.None, "")
            ' These steps must run in this order. The wrapper is assigned first, the None action
            ' clears the workspace and title, the units are listed, and then the facility view
            ' opens on the new model.
            LoadUnitNamesIntoTaskPanel(mGHGWrapper)
            ProcessMainTaskPanelClick(MainTaskPanel.MainTaskPanelAction.FacilityInfo, Me.MainTaskPanel1.FacilityInfoTaskTitle)


        Catch ex As Exception
            ' Each error code is the assembly name plus a fixed suffix, so a reported message can
            ' be traced to the method that raised it.
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Assembly.GetExecutingAssembly.GetName.Name & "-0014", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try

    End Sub

    Private Sub SaveGHGXmlFile()

        Try
            If SaveFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

            Dim strFilePath As String = SaveFileDialog1.FileName
            ' The pending editor was already saved by ProcessMainTaskPanelClick, so the file
            ' reflects what is on screen. A False result shows a message, and an exception goes to
            ' the message window.
            If Not mGHGWrapper.WriteToFile(strFilePath) Then
                MsgBox("The file was not saved successfully.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            End If
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Assembly.GetExecutingAssembly.GetName.Name & "-0015", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the editor for a unit ID. Subpart D units are searched first, so an ID found there
    ''' never reaches the subpart C lookup. An ID found in neither leaves the workspace empty.
    ''' </summary>
    Private Sub ShowUnitData(ByVal strUnitID As String)

        Try

            Dim dUnit = mGHGWrapper.FindSubpartDUnit(strUnitID)
            If dUnit IsNot Nothing Then
                If SubpartDInfo.Setup(dUnit) Then
                    SubpartDInfo.Dock = DockStyle.Fill
                    SubpartDInfo.Visible = True
                    mISave = SubpartDInfo
                End If
                Exit Sub
            End If

            Dim c6Unit = mGHGWrapper.FindSubpartCUnit(strUnitID)
            If c6Unit IsNot Nothing Then
                ' Only subpart C units that have Part75Details can be edited here. Others get a
                ' "Not available" box.
                If c6Unit.Part75Details IsNot Nothing Then
                    If SubpartCType6Info.Setup(c6Unit) Then
                        SubpartCType6Info.Dock = DockStyle.Fill
                        SubpartCType6Info.Visible = True
                        mISave = SubpartCType6Info
                    End If
                Else
                    MsgBox("Not available. [" & Assembly.GetExecutingAssembly.GetName.Name & "-0079]", MsgBoxStyle.Exclamation)
                End If
                Exit Sub
            End If


        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Assembly.GetExecutingAssembly.GetName.Name & "-0015", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try

    End Sub

    ''' <summary>
    ''' Hides only the direct children of WorkspacePanel. Each view then makes its own control
    ''' visible again.
    ''' </summary>
    Private Sub MakeAllWorkspaceControlsNotVisible()
        For Each c As Control In WorkspacePanel.Controls
            c.Visible = False
        Next
    End Sub

    ''' <summary>
    ''' Adds list entries for every existing unit of the first site, subpart C units before subpart
    ''' D units. It returns False after reporting an error, for example when there is no site at
    ''' index 0.
    ''' </summary>
    Private Function LoadUnitNamesIntoTaskPanel(ByVal w As GHGWrapper) As Boolean


        Try

            If w.GHG.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartC IsNot Nothing Then
                For Each u In w.GHG.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartC.UnitsCDetails
                    ' Passes False, whereas AddNewUnit passes True to click the new node, so
                    ' loading a whole file does not select each unit in turn.
                    MainTaskPanel1.AddUnit_SubpartC(u, False)
                Next
            End If

            If w.GHG.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartD IsNot Nothing Then
                For Each u In w.GHG.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartD.UnitDDetails
                    MainTaskPanel1.AddUnit_SubpartD(u, False)
                Next
            End If

        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Assembly.GetExecutingAssembly.GetName.Name & "-0016", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

        Return True

    End Function

    Private Function AddNewUnit() As Boolean

        Try

            'Determine unit name
            Dim dlgAddUnit As New AddNewUnitDialog
            ' It returns False without changing anything if the dialog is cancelled or the unit
            ' name is already in use.
            If dlgAddUnit.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return False

            'Make sure unit doesn't already exist
            If mGHGWrapper.DoesUnitExist(dlgAddUnit.UnitName) Then
                MsgBox(String.Format("Unit '{0}' is already defined.", dlgAddUnit.UnitName), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                Return False
            End If

            'Determine unit type: create the DDetails or CDetails section of the GHGWrapper and then add the small tree node in the main TreeView 
            Select Case dlgAddUnit.SelectedUnitType

                ' G4 and CEMS units differ only in the Part75MethodologyList value given to
                ' AddNewSubpartDUnit. Both start with one empty ElectricityFuelDetails entry.
                Case BreezeGhgUnitType.Part75_Part98SubpartD_G4

                    'Create new element and add to GHGWrapper
                    Dim dUnit As UnitDDetailsDataType = mGHGWrapper.AddNewSubpartDUnit(dlgAddUnit.UnitName, dlgAddUnit.UnitDescription, Part75MethodologyList.G4, dlgAddUnit.PlantCode)
                    If dUnit Is Nothing Then Return False

                    'Add unit to list of electricity producers
                    dUnit.ElectricityFuelDetails.Add(New ElectricityFuelDetailsDataType)

                    'Add name to TreeView, click the new node
                    MainTaskPanel1.AddUnit_SubpartD(dUnit, True)

                Case BreezeGhgUnitType.Part75_Part98SubpartD_CEMS

                    'Create new element and add to GHGWrapper
                    Dim dUnit As UnitDDetailsDataType = mGHGWrapper.AddNewSubpartDUnit(dlgAddUnit.UnitName, dlgAddUnit.UnitDescription, Part75MethodologyList.CEM, dlgAddUnit.PlantCode)
                    If dUnit Is Nothing Then Return False

                    'Add unit to list of electricity producers
                    dUnit.ElectricityFuelDetails.Add(New ElectricityFuelDetailsDataType)

                    'Add name to TreeView, click the new node
                    MainTaskPanel1.AddUnit_SubpartD(dUnit, True)

                ' The two Type 6 unit kinds use different wrapper factories, but each starts with
                ' one TierFuelDetails entry whose Part75FuelDetails node already exists.
                Case BreezeGhgUnitType.Part75_SubpartCType6_GasOilOnly

                    'Create new element and add to GHGWrapper
                    Dim u = mGHGWrapper.AddNewSubpartCType6Unit_AppendixDAndG(dlgAddUnit.UnitName, dlgAddUnit.UnitDescription, dlgAddUnit.PlantCode)
                    If u Is Nothing Then Return False
                    Dim td As New TierFuelDetailsDataType
                    u.TierFuelDetails.Add(td)
                    td.Part75FuelDetails = New Part75EmissionsDetailsNodeDataType

                    'Add name to TreeView, click the new node
                    MainTaskPanel1.AddUnit_SubpartC(u, True)


                Case BreezeGhgUnitType.Part75_SubpartCType6_MonitorCO2AndFlow

                    'Create new element and add to GHGWrapper
                    Dim newUnit = mGHGWrapper.AddNewSubpartCType6Unit_CEMS(dlgAddUnit.UnitName, dlgAddUnit.UnitDescription, dlgAddUnit.PlantCode)
                    If newUnit Is Nothing Then Return False
                    Dim td As New TierFuelDetailsDataType
                    newUnit.TierFuelDetails.Add(td)
                    td.Part75FuelDetails = New Part75EmissionsDetailsNodeDataType

                    'Add name to TreeView, click the new node
                    MainTaskPanel1.AddUnit_SubpartC(newUnit, True)

                Case BreezeGhgUnitType.SingleUnit_Tier2_EqC2a

                    'Create new element and add to GHGWrapper
                    Dim u As UnitsCDetailsDataType = mGHGWrapper.AddNewSubpartCUnit_Tier2EqC2a(dlgAddUnit.UnitName, dlgAddUnit.UnitDescription, dlgAddUnit.PlantCode)
                    If u Is Nothing Then Return False

                    'Add name to TreeView, click the new node
                    MainTaskPanel1.AddUnit_SubpartC(u, True)


                ' A unit type with no branch here is reported as an error message, and no unit is
                ' added.
                Case Else
                    Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Assembly.GetExecutingAssembly.GetName.Name & "-0017", String.Format("Unrecognized unit type. ({0})", dlgAddUnit.SelectedUnitType.ToString))

            End Select


        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Assembly.GetExecutingAssembly.GetName.Name & "-0018", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

        Return True

    End Function

#End Region

#Region "SubpartD"

    Private Sub SubpartDInfo_ClickedDisplayTableA1(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubpartDInfo.ClickedDisplayTableA1
        ShowTableA1()
    End Sub

    Private Sub SubpartDInfo_ClickedDisplayTableC2(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubpartDInfo.ClickedDisplayTableC2
        ShowTableC2()
    End Sub

    ''' <summary>
    ''' Keeps at most one Table A1 window open, owned by this form. A closed window is disposed and
    ''' gets rebuilt, and an open one is restored from minimized and brought to the front.
    ''' </summary>
    Private Sub ShowTableA1()

        If mTableA1Form Is Nothing OrElse mTableA1Form.IsDisposed Then
            mTableA1Form = New Part98TableDisplayForm
            mTableA1Form.ShowPart98TableA1()
            mTableA1Form.Show(Me)
        End If

        If mTableA1Form.WindowState = FormWindowState.Minimized Then
            mTableA1Form.WindowState = FormWindowState.Normal
        End If
        mTableA1Form.BringToFront()

    End Sub

    ''' <summary>
    ''' Works like ShowTableA1, but for Table C1.
    ''' </summary>
    Private Sub ShowTableC1()

        If mTableC1Form Is Nothing OrElse mTableC1Form.IsDisposed Then
            mTableC1Form = New Part98TableDisplayForm
            mTableC1Form.ShowPart98TableC1()
            mTableC1Form.Show(Me)
        End If

        If mTableC1Form.WindowState = FormWindowState.Minimized Then
            mTableC1Form.WindowState = FormWindowState.Normal
        End If
        mTableC1Form.BringToFront()

    End Sub

    ''' <summary>
    ''' Works like ShowTableA1, but for Table C2.
    ''' </summary>
    Private Sub ShowTableC2()

        If mTableC2Form Is Nothing OrElse mTableC2Form.IsDisposed Then
            mTableC2Form = New Part98TableDisplayForm
            mTableC2Form.ShowPart98TableC2()
            mTableC2Form.Show(Me)
        End If

        If mTableC2Form.WindowState = FormWindowState.Minimized Then
            mTableC2Form.WindowState = FormWindowState.Normal
        End If
        mTableC2Form.BringToFront()

    End Sub

    Private Sub OpenURL(ByVal url As String)

        Try
            ' Process.Start with a URL hands it to the shell, which opens it in the default
            ' handler. Any failure becomes an error message.
            Process.Start(url)
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Assembly.GetExecutingAssembly.GetName.Name & "-0000", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try

    End Sub

    Private Sub SubpartDInfo_ClickedRemoveUnit(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubpartDInfo.ClickedRemoveUnit
        Try
            ' The sender is cast to the subpart D editor to get the unit it shows. The facility
            ' view then opens, which first calls Save on that editor while mISave still points at
            ' it.
            RemoveSubpartDUnit(CType(sender, SubpartD).Unit)
            ProcessMainTaskPanelClick(MainTaskPanel.MainTaskPanelAction.FacilityInfo, MainTaskPanel1.FacilityInfoTaskTitle)
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Assembly.GetExecutingAssembly.GetName.Name & "-0080", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a subpart C unit from the first site's unit list and its entry from the task panel.
    ''' The panel entry is removed by unit name whatever Remove returned.
    ''' </summary>
    Private Function RemoveSubpartCUnit(ByVal u As UnitsCDetailsDataType) As Boolean

        Dim rc As Boolean = True

        Try

            ' A Nothing unit returns False before either the model or the panel is touched.
            If u Is Nothing Then
                Return False
            End If

            'Remove the unit from SubpartC
            Dim subPartCObj = mGHGWrapper.GHG.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartC
            If subPartCObj IsNot Nothing Then
                ' rc starts True, so it ends up as List.Remove's result: False only when the unit
                ' was not in the list. If the site has no SubPartC, rc stays True.
                rc = rc And subPartCObj.UnitsCDetails.Remove(u)
            End If

            'Remove the name from the unit list
            MainTaskPanel1.RemoveUnit(u.UnitIdentification.UnitName)

        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Assembly.GetExecutingAssembly.GetName.Name & "-0081", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

        Return rc

    End Function

    ''' <summary>
    ''' Works like RemoveSubpartCUnit, but against the first site's subpart D unit list.
    ''' </summary>
    Private Function RemoveSubpartDUnit(ByVal u As UnitDDetailsDataType) As Boolean

        Dim rc As Boolean = True

        Try

            If u Is Nothing Then Return False

            'Remove the unit from SubpartD
            Dim subPartDObj = mGHGWrapper.GHG.FacilitySiteInformation(0).FacilitySiteDetails.SubPartInformation.SubPartD
            If subPartDObj IsNot Nothing Then
                rc = rc And subPartDObj.UnitDDetails.Remove(u)
            End If

            'Remove the name from the unit list
            MainTaskPanel1.RemoveUnit(u.UnitIdentification.UnitName)

        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Assembly.GetExecutingAssembly.GetName.Name & "-0082", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

        Return rc

    End Function

#End Region

#Region "SubpartC Type6"

    Private Sub SubpartCType6Info_ClickedDisplayTableA1(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubpartCType6Info.ClickedDisplayTableA1
        ShowTableA1()
    End Sub

    Private Sub SubpartCType6Info_ClickedDisplayTableC2(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubpartCType6Info.ClickedDisplayTableC2
        ShowTableC2()
    End Sub

    Private Sub SubpartCType6Info_ClickedRemoveUnit(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubpartCType6Info.ClickedRemoveUnit
        Try
            ' The Type 6 editor's unit is removed from subpart C, and the facility view then
            ' replaces the editor in the same way as for subpart D removal.
            RemoveSubpartCUnit(CType(sender, SubpartCType6).Unit)
            ProcessMainTaskPanelClick(MainTaskPanel.MainTaskPanelAction.FacilityInfo, MainTaskPanel1.FacilityInfoTaskTitle)
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Assembly.GetExecutingAssembly.GetName.Name & "-0083", String.Format("An error occurred. {0}", ex.Message), ex)
        End Try
    End Sub


#End Region

#End Region


End Class
