' A task panel that holds a unit's characteristics as properties, recomputes which task items and
' groups are visible or enabled whenever one of them changes, and turns every task-item click into
' a single ItemClick event carrying a BreezeTaskPanelAction and the item's text. The flag setters
' store the new value in a backing field and then call one or more ShowAppropriate* methods. Those
' methods read all the fields together, so what ends up visible depends on the combination of
' flags, not on the order they were assigned in. ReportsMATS and ReportsTTTT instead re-apply
' whichever of EnableOnlyQFUGroup or EnableAllGroups matches the QFU group's current SpecialGroup
' state. On load the panel starts in the QFU-only state, and the other groups stay disabled until
' EnableAllGroups runs.
Imports Lantarel.Breeze


Namespace Lantarel.Breeze.UI
Public Class BreezeTaskPanel

    ''' <summary>
    ''' Has no backing field: the checkbox itself holds the state, so the getter returns whatever
    ''' the user has ticked, and setting it refreshes no task visibility.
    ''' </summary>
    Public Property IsNonOpQuarter() As Boolean

        Get
            Return chkboxEm_NonOpQtr.Checked
        End Get
        Set(ByVal Value As Boolean)
            chkboxEm_NonOpQtr.Checked = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by ShowAppropriateQATasks and ShowAppropriateEMTasks but not by ShowAppropriateMPTasks,
    ''' which is why the setter refreshes only those two.
    ''' </summary>
    Private mIsLME As Boolean = False
    Public Property IsLME() As Boolean

        Get
            Return mIsLME
        End Get
        Set(ByVal Value As Boolean)
            ' The field must be assigned before the refresh calls, because the ShowAppropriate*
            ' methods read the fields rather than the incoming value.
            mIsLME = Value
            ShowAppropriateQATasks()
            ShowAppropriateEMTasks()
        End Set
    End Property

    ''' <summary>
    ''' The only flag read by all three ShowAppropriate* methods: MP uses it for the annual-updates
    ''' group and the span evaluation item, so every list is refreshed here.
    ''' </summary>
    Private mIsAppE As Boolean = False
    Public Property IsAppE() As Boolean

        Get
            Return mIsAppE
        End Get
        Set(ByVal Value As Boolean)
            mIsAppE = Value

            ShowAppropriateQATasks()
            ShowAppropriateEMTasks()
            ShowAppropriateMPTasks()

        End Set
    End Property

    ''' <summary>
    ''' Read only by ShowAppropriateQATasks, where it selects the SFTL items and decides whether the
    ''' non-CEM group is shown in the standard branch.
    ''' </summary>
    Private mUsesFlowMonitor As Boolean = False
    Public Property UsesFlowMonitor() As Boolean

        Get
            Return mUsesFlowMonitor
        End Get
        Set(ByVal Value As Boolean)
            mUsesFlowMonitor = Value
            ShowAppropriateQATasks()
        End Set
    End Property

    ''' <summary>
    ''' Read only in ShowAppropriateQATasks, so only the QA list is refreshed when it changes.
    ''' </summary>
    Private mUsesPMMonitor As Boolean = False
    Public Property UsesPMMonitor() As Boolean
        Get
            Return mUsesPMMonitor
        End Get
        Set(ByVal Value As Boolean)
            mUsesPMMonitor = Value
            ShowAppropriateQATasks()
        End Set
    End Property

    ''' <summary>
    ''' Read only in ShowAppropriateMPTasks, where it shows the qualification update item and is one
    ''' of the conditions that keep the annual-updates group visible.
    ''' </summary>
    Private mCanUpdateQualifications As Boolean = False
    Public Property CanUpdateQualifications() As Boolean

        Get
            Return mCanUpdateQualifications
        End Get
        Set(ByVal Value As Boolean)
            mCanUpdateQualifications = Value
            ShowAppropriateMPTasks()
        End Set
    End Property

    ''' <summary>
    ''' Has no initializer, but a Boolean field starts as False, the same as the other flags.
    ''' </summary>
    Private mUsesLoad As Boolean
    Public Property UsesLoad() As Boolean

        Get
            Return mUsesLoad
        End Get
        Set(ByVal Value As Boolean)
            mUsesLoad = Value
            ShowAppropriateMPTasks()
        End Set
    End Property

    ''' <summary>
    ''' The setter does not switch modes; it re-applies the current mode so that the MATS group's
    ''' Visible (and, in all-groups mode, Enabled) state picks up the new value. Setting it while in
    ''' QFU-only mode therefore leaves the other groups disabled.
    ''' </summary>
    Private mReportsMATS As Boolean = False
    Public Property ReportsMATS() As Boolean

        Get
            Return mReportsMATS
        End Get
        Set(ByVal Value As Boolean)
            mReportsMATS = Value
            ' SpecialGroup on the QFU group acts as the mode flag: EnableOnlyQFUGroup sets it True
            ' and EnableAllGroups sets it False.
            If (Me.taskgroupQFU.SpecialGroup = True) Then
                EnableOnlyQFUGroup()
            Else
                EnableAllGroups()
            End If

        End Set
    End Property

    Private mReportsTTTT As Boolean = False
    Public Property ReportsTTTT() As Boolean

        Get
            Return mReportsTTTT
        End Get
        Set(ByVal Value As Boolean)
            mReportsTTTT = Value
            ' Same mode test as ReportsMATS, so the TTTT group's visibility follows the new value
            ' without leaving QFU-only mode.
            If (Me.taskgroupQFU.SpecialGroup = True) Then
                EnableOnlyQFUGroup()
            Else
                EnableAllGroups()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Disables the MP, Em, QA and MATS groups and collapses them, leaving QFU as the only usable
    ''' group. The TTTT group is disabled but its expanded state is not touched. MATS and TTTT keep
    ''' their visibility from the report flags, so a reported group appears disabled rather than
    ''' disappearing.
    ''' </summary>
    Public Sub EnableOnlyQFUGroup()

        Me.taskgroupQFU.SpecialGroup = True

        Me.taskgroupMP.Enabled = False
        Me.taskgroupMP.Expanded = False

        Me.taskgroupEm.Enabled = False
        Me.taskgroupEm.Expanded = False

        Me.taskgroupQA.Enabled = False
        Me.taskgroupQA.Expanded = False

        Me.taskgroupMATS.Enabled = False
        Me.taskgroupMATS.Expanded = False
        Me.taskgroupMATS.Visible = Me.mReportsMATS

        Me.taskgroupTTTT.Enabled = False
        Me.taskgroupTTTT.Visible = Me.mReportsTTTT


    End Sub

    ''' <summary>
    ''' Em is expanded again here, but MP and QA are only re-enabled, so if an earlier
    ''' EnableOnlyQFUGroup collapsed them they stay collapsed until the user opens them. MATS and
    ''' TTTT become both enabled and visible only when their report flag is set; for example, with
    ''' ReportsMATS False the MATS group stays hidden and disabled.
    ''' </summary>
    Public Sub EnableAllGroups()
        Me.taskgroupQFU.SpecialGroup = False

        Me.taskgroupMP.Enabled = True
        Me.taskgroupEm.Enabled = True
        Me.taskgroupEm.Expanded = True
        Me.taskgroupQA.Enabled = True

        Me.taskgroupMATS.Enabled = Me.mReportsMATS
        Me.taskgroupMATS.Visible = Me.mReportsMATS

        Me.taskgroupTTTT.Enabled = Me.mReportsTTTT
        Me.taskgroupTTTT.Visible = Me.mReportsTTTT

    End Sub

    ''' <summary>
    ''' Picks one of three layouts. The first applies when all four of LME, Appendix E, flow monitor
    ''' and PM monitor are set. The second applies when LME or Appendix E is set. The third is the
    ''' standard list used when neither is set. For example, with IsLME True, IsAppE False and
    ''' UsesFlowMonitor True, the second branch hides the CEM group, hides fuel flow accuracy and
    ''' transmitter, and shows the non-CEM group with the FFTL check and baseline.
    ''' </summary>
    Private Sub ShowAppropriateQATasks()

        ' Not sure this is necessary, but hide group since check boxes
        ' will be taking care of the display
        If (Me.mIsLME = True And Me.mIsAppE = True And _
                mUsesFlowMonitor = True And mUsesPMMonitor = True) Then
            ' In this branch only the three QA subgroups are hidden; the visibility of the
            ' individual items inside them is left as it was.
            Me.taskGroupQACEM.Visible = False
            Me.taskgroupQANonCEM.Visible = False
            Me.taskgroupQAOther.Visible = False

        Else

            ' If any one is true, then show the former LME and Appendix E lists
            If (Me.mIsLME = True Or Me.mIsAppE = True) Then

                Me.taskGroupQACEM.Visible = False

                Me.taskQA_FuelFlowAccTest.Visible = False
                Me.taskQA_TransmitterTest.Visible = False
                Me.taskQA_FFTLCheck.Visible = True
                Me.taskQA_FFTLBase.Visible = True

                ' Throw out others depending on being LME or Appendix E
                If (Me.mIsAppE = True) Then
                    Me.taskQA_UnitDefaultTest.Visible = False
                    Me.taskQA_AETest.Visible = False

                ElseIf (Me.mIsLME = True) Then
                    Me.taskQA_UnitDefaultTest.Visible = False
                    Me.taskQA_AETest.Visible = False
                End If


                ' Here the non-CEM group carries the visible FFTL items, while the CEM and Other
                ' groups stay hidden.
                Me.taskgroupQANonCEM.Visible = True
                Me.taskgroupQAOther.Visible = False

            Else

                ' If neither is true, then standard 75 list
                ' To guarantee correct order set not visible in reverse order

                Me.taskQA_Linearity.Visible = True
                ' The standard branch sets each item's visibility before showing the CEM group at
                ' the end, and the item order follows the existing note about setting visibility
                ' in reverse order.
                Me.taskQA_RATA.Visible = True

                ' SFTL tasks only shown for flow monitors
                If (Me.mUsesFlowMonitor = True) Then
                    Me.taskQA_SFTL.Visible = True
                    Me.taskQA_SFTLRef.Visible = True
                Else
                    Me.taskQA_SFTL.Visible = False
                    Me.taskQA_SFTLRef.Visible = False
                End If

                If (Me.mUsesPMMonitor = True) Then
                    Me.taskQA_PMACA.Visible = False
                Else
                    Me.taskQA_PMACA.Visible = False
                End If


                ' These tasks can be hidden with the chkboxShowAll options 
                If (Me.chkboxQA_ShowAll.Checked = True) Then
                    Me.taskQA_7DayCal.Visible = False
                    Me.taskQA_CycleTime.Visible = False
                    Me.taskQA_OfflineCalDemo.Visible = False

                Else
                    Me.taskQA_7DayCal.Visible = False
                    Me.taskQA_CycleTime.Visible = False
                    Me.taskQA_OfflineCalDemo.Visible = False

                End If

                ' The CEM group is shown only after its items have been decided, so it appears
                ' with the final set rather than an intermediate one.
                Me.taskGroupQACEM.Visible = True

                ' Hide the LME and Appendix E items
                Me.taskQA_AETest.Visible = False
                Me.taskQA_UnitDefaultTest.Visible = False

                ' Dont take out these items if there is a fuel flow monitor
                If (mUsesFlowMonitor = True) Then
                    Me.taskQA_FuelFlowAccTest.Visible = False
                    Me.taskQA_TransmitterTest.Visible = False
                    Me.taskQA_FFTLCheck.Visible = False
                    Me.taskQA_FFTLBase.Visible = False
                    ' With a flow monitor the whole non-CEM group is hidden. Without one it is
                    ' shown with the FFTL check and baseline. For example, with all four flags
                    ' False, the CEM group shows Linearity and RATA without SFTL, and the non-CEM
                    ' group shows the FFTL pair.
                    Me.taskgroupQANonCEM.Visible = False

                Else
                    Me.taskQA_FuelFlowAccTest.Visible = False
                    Me.taskQA_TransmitterTest.Visible = False
                    Me.taskQA_FFTLCheck.Visible = True
                    Me.taskQA_FFTLBase.Visible = True
                    Me.taskgroupQANonCEM.Visible = True
                End If

                ' All three branches of this method set the Other group to hidden; no path here
                ' makes it visible.
                Me.taskgroupQAOther.Visible = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' taskEm_Cals is shown only when the unit is neither LME nor Appendix E. The IsLME and IsAppE
    ''' setters call this method, so a new value of either flag takes effect here at once.
    ''' </summary>
    Private Sub ShowAppropriateEMTasks()

        If (Me.mIsLME = True And Me.mIsAppE = True) Then
            ' Hide for Appendix E / LME
            Me.taskEm_Cals.Visible = False
        Else
            If (Me.mIsLME = True Or Me.mIsAppE = True) Then
                ' Hide if LME or Appendix E but not both
                Me.taskEm_Cals.Visible = False
            Else
                ' Show if the normal CEM program
                Me.taskEm_Cals.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The annual-updates group is visible when any one of three conditions holds: qualifications
    ''' can be updated, load is used, or the unit is not Appendix E. For example, IsAppE True with
    ''' the other two False hides it, while IsAppE False shows it regardless of the others. Each
    ''' item inside then follows a single flag.
    ''' </summary>
    Private Sub ShowAppropriateMPTasks()
        ' Show the group and monplan update if we have a facility with a load
        ' or determined we could change qualifications
        Me.taskgroupMP_AnnualUpdates.Visible = _
          (Me.mCanUpdateQualifications = True Or Me.mUsesLoad = True Or _
            Me.mIsAppE = False)

        Me.taskMP_UpdateMonQuals.Visible = (Me.mCanUpdateQualifications = True)
        Me.taskMP_EvalSpans.Visible = (Me.mIsAppE = False)
        Me.taskMP_EvalUnitLoad.Visible = (Me.mUsesLoad = True)

    End Sub

    ''' <summary>
    ''' Calls the click handler with Nothing for both arguments, so host code raises the same
    ''' ItemClick event a user click would. The handler reads neither argument, so passing Nothing
    ''' is harmless.
    ''' </summary>
    Public Sub ManageQFUList()
        taskQFU_ManageList_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Lets the host trigger QFU selection programmatically through the same event path as clicking
    ''' the item.
    ''' </summary>
    Public Sub AskUserToSelectQFU()
        taskQFU_Select_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The panel's only outward signal. Each handler passes Me as sender plus the action and the
    ''' clicked item's Text, except the show-all checkbox, which passes Nothing for the text.
    ''' </summary>
    Public Event ItemClick(ByVal sender As Object, ByVal e As BreezeTaskPanelActionEventArgs)

    ''' <summary>
    ''' Every task-item handler below follows this pattern: it maps one item to one
    ''' BreezeTaskPanelAction and performs no work itself, leaving the listener to act.
    ''' </summary>
    Private Sub taskQFU_ManageList_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQFU_ManageList.Click

        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QFU_ManageList, Me.taskQFU_ManageList.Text))

    End Sub

    Private Sub taskQFU_Select_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQFU_SelectQFU.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QFU_SelectQFU, Me.taskQFU_SelectQFU.Text))
    End Sub

    Private Sub taskMP_View_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskMP_View.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.MP_View, Me.taskMP_View.Text))
    End Sub

    Private Sub taskMP_Save_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskMP_Save.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.MP_Save, Me.taskMP_Save.Text))
    End Sub

    ''' <summary>
    ''' This item is visible only when IsAppE is False, per ShowAppropriateMPTasks.
    ''' </summary>
    Private Sub taskMP_EvalSpans_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskMP_EvalSpans.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.MP_EvaluateSpans, Me.taskMP_EvalSpans.Text))
    End Sub

    Private Sub taskMP_EvalUnitLoad_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskMP_EvalUnitLoad.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.MP_EvaluateUnitLoad, Me.taskMP_EvalUnitLoad.Text))
    End Sub

    ''' <summary>
    ''' This item is visible only while CanUpdateQualifications is True.
    ''' </summary>
    Private Sub taskMP_UpdateMonQuals_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskMP_UpdateMonQuals.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.MP_UpdateQualificationPercentages, Me.taskMP_UpdateMonQuals.Text))
    End Sub

    Private Sub taskQA_Import_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_Import.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_Import, Me.taskQA_Import.Text))
    End Sub

    Private Sub taskQA_Summary_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_Summary.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_Summary, Me.taskQA_Summary.Text))
    End Sub

    Private Sub taskQA_Save_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_Save.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_Save, Me.taskQA_Save.Text))
    End Sub

    ''' <summary>
    ''' The QA list is recomputed before the event is raised, so listeners see the panel already
    ''' updated for the new checkbox state.
    ''' </summary>
    Private Sub chkboxQA_ShowAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkboxQA_ShowAll.CheckedChanged

        ' Reinitiate the CEM tests
        ShowAppropriateQATasks()

        If (Me.chkboxQA_ShowAll.Checked = True) Then
            ' The text argument is Nothing for both show-all actions, so listeners must not assume
            ' a non-null item text for them.
            RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_ShowAllItems_Enabled, Nothing))
        Else
            RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_ShowAllItems_Disabled, Nothing))
        End If

    End Sub

    Private Sub taskQA_7DayCal_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_7DayCal.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_7DayCals, Me.taskQA_7DayCal.Text))
    End Sub

    Private Sub taskQA_CycleTime_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_CycleTime.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_CycleTime, Me.taskQA_CycleTime.Text))
    End Sub

    Private Sub taskQA_Linearity_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_Linearity.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_Linearity, Me.taskQA_Linearity.Text))
    End Sub

    Private Sub taskQA_RATA_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_RATA.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_RATA, Me.taskQA_RATA.Text))
    End Sub

    Private Sub taskQA_SFTL_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_SFTL.Click
        ' The SFTL items this handler and the next serve are shown only in the standard QA branch,
        ' and only when UsesFlowMonitor is True.
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_SFTLCheck, Me.taskQA_SFTL.Text))
    End Sub

    Private Sub taskQA_SFTLRef_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_SFTLRef.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_SFTLReference, Me.taskQA_SFTLRef.Text))
    End Sub

    Private Sub taskQA_OfflineCalDemo_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_OfflineCalDemo.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_OfflineCalDemo, Me.taskQA_OfflineCalDemo.Text))
    End Sub

    Private Sub taskQA_MonthlyHg_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_MonthlyHg.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_MonthlyHgCheck, Me.taskQA_MonthlyHg.Text))
    End Sub

    Private Sub taskQA_PMACA_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_PMACA.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_PMACA, Me.taskQA_PMACA.Text))
    End Sub

    Private Sub taskQA_AETest_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_AETest.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_AECorrelationTest, Me.taskQA_AETest.Text))
    End Sub

    Private Sub taskQA_FuelFlowAccTest_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_FuelFlowAccTest.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_FuelFlowAccTest, Me.taskQA_FuelFlowAccTest.Text))
    End Sub

    Private Sub taskQA_TransmitterTest_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_TransmitterTest.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_TransmitterTest, Me.taskQA_TransmitterTest.Text))
    End Sub

    Private Sub taskQA_FFTLCheck_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_FFTLCheck.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_FFTLCheck, Me.taskQA_FFTLCheck.Text))
    End Sub

    Private Sub taskQA_FFTLBase_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_FFTLBase.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_FFTLBaseline, Me.taskQA_FFTLBase.Text))
    End Sub

    Private Sub taskQA_UnitDefaultTest_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_UnitDefaultTest.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_UnitDefaultTest, Me.taskQA_UnitDefaultTest.Text))
    End Sub

    Private Sub taskQA_Events_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_Events.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_Events, Me.taskQA_Events.Text))
    End Sub

    Private Sub taskQA_ExtExmp_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_ExtExmp.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_ExtensionsExemptions, Me.taskQA_ExtExmp.Text))
    End Sub

    Private Sub taskQA_MiscTests_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskQA_MiscTests.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.QA_MiscTests, Me.taskQA_MiscTests.Text))
    End Sub

    Private Sub taskTTTT_AnnualOutput_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskTTTT_AnnualOutput.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.TTTT_AnnualOutput, Me.taskTTTT_AnnualOutput.Text))
    End Sub

    Private Sub taskEm_HourlyData_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskEm_HourlyData.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.Em_HourlyData, Me.taskEm_HourlyData.Text))
    End Sub

    ''' <summary>
    ''' This item is visible only when both IsLME and IsAppE are False, per ShowAppropriateEMTasks.
    ''' </summary>
    Private Sub taskEm_Cals_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskEm_Cals.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.Em_Cals, Me.taskEm_Cals.Text))
    End Sub

    Private Sub taskEm_IntfChecks_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskEm_IntfChecks.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.Em_IntfChecks, Me.taskEm_IntfChecks.Text))
    End Sub

    Private Sub taskEm_LKAnalyzers_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskEm_LKAnalyzers.Click

        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.Em_LKAnalyzers, Me.taskEm_LKAnalyzers.Text))

    End Sub

    Private Sub taskEm_InvalidPeriods_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskEm_InvalidPeriods.Click

        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.Em_AdditionalInvalidPeriods, Me.taskEm_InvalidPeriods.Text))

    End Sub


    Private Sub taskEm_Generate_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskEm_Generate.Click
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.Em_Generate, Me.taskEm_Generate.Text))
    End Sub

    Private Sub taskMATSComp_Generate_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles taskMATSComp_Generate.Click
        ' Reachable only when the MATS group is visible and enabled, which EnableAllGroups allows
        ' only when ReportsMATS is True.
        RaiseEvent ItemClick(Me, New BreezeTaskPanelActionEventArgs(BreezeTaskPanelAction.MATSCompliance_Generate, Me.taskMATSComp_Generate.Text))
    End Sub


    ''' <summary>
    ''' Puts the panel into QFU-only mode at startup, which also sets SpecialGroup True. That is the
    ''' state the ReportsMATS and ReportsTTTT setters test later when they are assigned.
    ''' </summary>
    Private Sub BreezeTaskPanel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        EnableOnlyQFUGroup()
    End Sub
End Class
End Namespace
