Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.ConflictCheck
Imports Lantarel.Breeze.UI.Editors.CalibrationData.CalibrationEditor.CalibrationFieldEdits
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General

Partial Class EditorData
    Inherits System.Windows.Forms.UserControl


    '=============================== Global Data ========================================

    'Caches the monitoring plan associated with this set of calibrations.

    ' Set once the user asks not to be told again why a cell can't be edited.
    Private CalBailOut As Boolean = False

#Region " Row Selection Combobox "
#End Region

#Region "SAVING UNSAVED EDITS"

    ' Keep track of the outstanding calibration edits, organized
    ' by calibration, and field.
    Private mUnsavedEdits As New CalEditDictionary

#End Region

#Region "RECHECK CONFLICT READINESS"

#End Region

#Region "Current Row Changed functions"

    ' mIgnoreChanges can be "set" by turning it TRUE or FALSE, even multiple 
    ' times in a row. However, in order to "get" the boolean value, the no.
    ' of times it was set TRUE and FALSE must match...otherwise, it's ambigious.

    Private mIgnoreChangesSemaphore As Int32 = 0
    ''' <summary>
    ''' True whenever the counter is not zero, including below zero. A Decrement with no matching
    ''' Increment therefore also reads as ignoring changes.
    ''' </summary>
    Private ReadOnly Property IgnoreChanges() As Boolean
        Get
            Return (mIgnoreChangesSemaphore <> 0)
        End Get
    End Property
    ''' <summary>
    ''' Every call must be paired with IgnoreChanges_Decrement. Nested pairs are allowed, and
    ''' changes are honoured again only when the outermost pair closes.
    ''' </summary>
    Private Sub IgnoreChanges_Increment()
        mIgnoreChangesSemaphore += 1
    End Sub
    Private Sub IgnoreChanges_Decrement()
        mIgnoreChangesSemaphore -= 1
    End Sub

#End Region

#Region "Colors"
#End Region

    '=============================== Initialize Form ========================================

#Region " Contructors and Populators "

    Sub New()
        InitializeComponent()

        mSeriousColor = CommonColors.Color_Serious
        mWarningColor = CommonColors.Color_Warning
        mEditedColor = CommonColors.Color_Edited
        mCalColor = ColorFunctions.GetLighterColor(Color.Aquamarine, 50)
        mZeroColor = CommonColors.Color_ZeroInjection
        mUpscaleColor = CommonColors.Color_UpscaleInjection

        ' ShowData selects the filter by setting Text to these same constants, so the item strings
        ' must match them exactly.
        cboSelectedRowFilter.Items.Clear()
        cboSelectedRowFilter.Items.Add(MCONST_ROWSELECT_ALL)
        cboSelectedRowFilter.Items.Add(MCONST_ROWSELECT_CONFLICTS)
        cboSelectedRowFilter.Items.Add(MCONST_ROWSELECT_ONLINE)
        cboSelectedRowFilter.Items.Add(MCONST_ROWSELECT_OFFLINE)
        cboSelectedRowFilter.Items.Add(MCONST_ROWSELECT_DUPLICATES)


        'Populate the component filter pulldown and also populate a list of
        'allowable CalFieldEdits for every component type.
        cboSelectedComponentFilter.Items.Clear()

        mAllowedEditsByComponentType = New Dictionary(Of ComponentTypeCodeType, List(Of CalEditField))
        ' Only the component types listed in the cases get an entry. Any other type is absent from
        ' the dictionary, so lookups must allow for a missing key.
        For Each comp As ComponentTypeCodeType In System.Enum.GetValues(GetType(ComponentTypeCodeType))
            Select Case comp
                Case ComponentTypeCodeType.CO, _
                     ComponentTypeCodeType.NOX, _
                     ComponentTypeCodeType.SO2, _
                     ComponentTypeCodeType.Hg, ComponentTypeCodeType.HCL

                    'These components have everything except flow
                    Dim lst As New List(Of CalEditField)
                    ' Every CalEditField value is added, the cylinder fields included.
                    For Each calfield As CalEditField In System.Enum.GetValues(GetType(CalEditField))
                        lst.Add(calfield)
                    Next
                    ' Dictionary.Add throws on a repeated key, so each component type may appear
                    ' in only one case.
                    mAllowedEditsByComponentType.Add(comp, lst)

                Case ComponentTypeCodeType.FLOW, _
                     ComponentTypeCodeType.CO2, ComponentTypeCodeType.H2O
                    'These components have everything except cylinder
                    Dim lst As New List(Of CalEditField)
                    ' The four cylinder fields are the only ones left out. A value later added to
                    ' CalEditField is allowed here unless it is excluded as well.
                    For Each calfield As CalEditField In System.Enum.GetValues(GetType(CalEditField))
                        If (calfield <> CalEditField.CylinderVender) AndAlso _
                           (calfield <> CalEditField.CylinderID) AndAlso _
                           (calfield <> CalEditField.CylinderGasCode) AndAlso _
                           (calfield <> CalEditField.CylinderExpiration) _
                        Then
                            lst.Add(calfield)
                        End If
                    Next
                    mAllowedEditsByComponentType.Add(comp, lst)

            End Select
        Next

    End Sub

    Public Sub ShowData(ByVal mp As MonitoringPlan, _
                        ByVal anyDateInQuarter As DateTime, _
                        ByVal cals As List(Of IDailyQAData), _
                        ByVal conflicts As CalConflictList, _
                        ByVal di As DIWrapper, _
                        ByVal workFolder As String, _
                        ByVal progress As IProgress)

        mMP = mp
        ' Only the caller's list reference is kept, not a copy. Later changes the caller makes to
        ' the list are seen here.
        mCalibrations = cals
        mConflicts = conflicts
        mWorkFolder = workFolder
        mDI = di

        ' Raised before the conflict buttons and combo boxes are set below, so those changes
        ' happen while IgnoreChanges is True. It must be balanced by the Decrement at the end of
        ' this method.
        IgnoreChanges_Increment()

        ButtonShowSeriousConflicts.Checked = True
        ButtonShowWarningConflicts.Checked = True
        ButtonShowInfoConflicts.Checked = True
        cboSelectedRowFilter.Text = MCONST_ROWSELECT_ALL

        PopulateComponentComboBox(anyDateInQuarter)
        cboSelectedComponentFilter.Text = MCONST_ROWSELECT_ALLCOMPS

        ' Edits left over from a previously shown data set are discarded without being saved.
        mUnsavedEdits.Clear()

        progress.UpdateProgress(0, 100, "Formatting calibrations...")
        ' The calibration pass uses the full 0 to 100 range and then calls Done. The conflict and
        ' marking passes that follow share a second 0 to 100 range: 50 after the conflicts, 100
        ' after marking.
        ShowData_CalibrationData(progress)
        progress.Done()

        progress.UpdateProgress(0, 100, "Formatting conflicts...")
        ShowData_Conflicts(progress)
        progress.UpdateProgress(50, 100)

        ' Runs only after both grids have been filled by the two calls above.
        ShowData_MarkDataRows(progress)
        progress.UpdateProgress(100, 100)

        SetCalColumnVisibilities()
        progress.Done()

        ' Balances the Increment above. If anything in between throws, this line is skipped and
        ' IgnoreChanges stays True.
        IgnoreChanges_Decrement()


    End Sub


#End Region


#Region " Saving Conflict Log. "

#End Region

    ''' <summary>
    ''' These dictionaries are keyed by object, so lookups use each key type's own equality.
    ''' </summary>
    Private calToGCIndexDict As New Dictionary(Of IDailyQAData, Integer)
    Private conflictToGCIndexDict As New Dictionary(Of OneCalConflict, Integer)


End Class
