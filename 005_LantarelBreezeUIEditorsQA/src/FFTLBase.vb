' Shows one fuel flow-to-load baseline test in a form and writes each user edit straight back into
' the record it was given. A caller loads a test and plan through Setup or the two properties. A
' type check keeps mtsdTestData empty for any other test type, and DisplayTestData then fills
' every box from the summary and from its first item, cast to FuelFlowToLoadBaselineData. The
' numeric, date and code boxes each pair a Validating handler, which rejects bad text with a
' message box, with a Validated handler that parses the text, compares it with the stored value
' and writes only on a real change; Return or a list pick runs the same steps at once. Every write
' sets mblnEdited and raises DataEdited, and only the QATestSummaryData setter and Setup clear
' that flag again.
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan


Namespace Lantarel.Breeze.UI.Editors.QA
''' <summary>
''' User control for displaying and editing Fuel Flow-to-Load baseline data.
''' </summary>
Public Class FFTLBase
    Implements IQATestDataView

    ''' <summary>
    ''' The test shown and edited. The Validated handlers write directly into this object and into
    ''' its first item. It is Nothing when no test was given or the given test was not FFTLBaseline,
    ''' and every handler then does nothing.
    ''' </summary>
    Private mtsdTestData As TestSummaryData = Nothing
    Private mtsdOriginalData As TestSummaryData = Nothing
    ''' <summary>
    ''' Stored by the MonitorPlan setter and by Setup; among the members here only the getter reads
    ''' it back.
    ''' </summary>
    Private mmpMonPlan As lantarel.Breeze.XmlMonPlan.MonitoringPlan
    Private msysSystem As Lantarel.Breeze.XmlMonPlan.MonitoringSystemData
    ''' <summary>
    ''' Set True by any handler that writes a value. Cleared after each load by the
    ''' QATestSummaryData setter and by Setup, but not by the MonitorPlan setter.
    ''' </summary>
    Private mblnEdited As Boolean = False
    ''' <summary>
    ''' Starts False, so setting [ReadOnly] to False on a new control changes no box state; the
    ''' designer's settings stay in force until True is set.
    ''' </summary>
    Private mblnReadOnly As Boolean = False

#Region "IQATestDataView Implementation"

    ''' <summary>
    ''' Raised after each stored change. The combo handlers and the test number, PEI, accuracy and
    ''' comment handlers pass this control as sender. The numeric and date handlers pass on the
    ''' sender they received, which is the text box whether they run from the Validated event or
    ''' from KeyUp.
    ''' </summary>
    Public Event DataEdited As IQATestDataView.DataEditedEventHandler Implements IQATestDataView.DataEdited

    ''' <summary>
    ''' Returns true if the test being displayed is the correct type for this control.
    ''' </summary>
    Public Function CheckQATestType() As Boolean Implements IQATestDataView.CheckQATestType
        ' False both when no test is held and when the held test has another type. Both setters
        ' refuse other types, so in practice this reports whether a test is loaded.
        Return Not mtsdTestData Is Nothing AndAlso mtsdTestData.TestTypeCode = TestTypeCodeType.FFTLBaseline
    End Function

    ''' <summary>
    ''' Returns true if the test data has been edited since it was set.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property HasBeenEdited() As Boolean Implements IQATestDataView.HasBeenEdited
        Get
            Return mblnEdited
        End Get
    End Property

    ''' <summary>
    ''' Get/Set the monitoring plan.
    ''' </summary>
    ''' <value>lantarel.Breeze.XmlMonPlan.MonitoringPlan</value>
    ''' <returns>lantarel.Breeze.XmlMonPlan.MonitoringPlan</returns>
    <ComponentModel.Browsable(False)> _
    Public Property MonitorPlan() As Lantarel.Breeze.XmlMonPlan.MonitoringPlan Implements IQATestDataView.MonitorPlan
        Get
            Return mmpMonPlan
        End Get
        Set(ByVal value As Lantarel.Breeze.XmlMonPlan.MonitoringPlan)
            mmpMonPlan = value
            ' Redisplays the held test. DisplayTestData reads nothing from the plan, and
            ' mblnEdited is left as it was.
            DisplayTestData()
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the QA test summary data to be displayed/edited.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Property QATestSummaryData() As TestSummaryData Implements IQATestDataView.QATestSummaryData
        Get
            Return mtsdTestData
        End Get
        Set(ByVal Value As Lantarel.Breeze.XmlQACert.TestSummaryData)
            ' A Nothing value passes this check and simply clears the view. Only a non-null test
            ' of another type raises message BUIQA-0050 and leaves the control empty instead of
            ' showing data of the wrong kind.
            If Not Value Is Nothing AndAlso Value.TestTypeCode <> TestTypeCodeType.FFTLBaseline Then
                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.ERR, _
                   "BUIQA-0050", _
                   String.Format("Attempting to use a Fuel Flow-to-Load Baseline control for a non-FFTL baseline type test, " & _
                                      "test type '{0}'.", _
                                      Value.TestTypeCode))
                mtsdTestData = Nothing
            Else
                mtsdTestData = Value
            End If
            ' With no test held the whole frame is disabled, so no box can be edited until a valid
            ' test arrives.
            fraFFTL.Enabled = Not mtsdTestData Is Nothing
            DisplayTestData()
            ' Cleared after DisplayTestData, so a freshly loaded test reports no edits even if
            ' filling the combo boxes fires their change handlers.
            mblnEdited = False
        End Set
    End Property

    ''' <summary>
    ''' Returns the QA test type supported by this user control.
    ''' </summary>
    ''' <returns>FFTLBaseline</returns>
    Public ReadOnly Property QATestType() As TestTypeCodeType Implements IQATestDataView.QATestType
        Get
            Return TestTypeCodeType.FFTLBaseline
        End Get
    End Property

    ''' <summary>
    ''' Denotes whether or not this control is for display purposes only or if editing is enabled.
    ''' </summary>
    Public Property [ReadOnly]() As Boolean Implements IQATestDataView.ReadOnly
        Get
            Return mblnReadOnly
        End Get
        Set(ByVal value As Boolean)
            ' Acts only when the value really changes. Combo boxes are disabled, while text boxes
            ' are only made read-only, so their text can still be selected. txtUSP and txtMID are
            ' never touched here and keep their designer state.
            If value <> mblnReadOnly Then
                mblnReadOnly = value
                cmbFuelUOM.Enabled = Not mblnReadOnly
                cmbHeatRateUOM.Enabled = Not mblnReadOnly
                txtTestNumber.ReadOnly = mblnReadOnly
                txtTestStart.ReadOnly = mblnReadOnly
                txtTestEnd.ReadOnly = mblnReadOnly

                txtAccuracyID.ReadOnly = mblnReadOnly
                txtPEIID.ReadOnly = mblnReadOnly
                txtLoad.ReadOnly = mblnReadOnly
                txtFuel.ReadOnly = mblnReadOnly
                txtBaselineFTLRatio.ReadOnly = mblnReadOnly
                txtHeatRate.ReadOnly = mblnReadOnly
                txtBaselineGHR.ReadOnly = mblnReadOnly

                txtComment.ReadOnly = mblnReadOnly
                txtCoFire.ReadOnly = mblnReadOnly
                txtRamping.ReadOnly = mblnReadOnly
                txtLowLoad.ReadOnly = mblnReadOnly
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets up the control for use.
    ''' </summary>
    ''' <param name="tsdTestSummaryData">The test summary data to be displayed/edited.</param>
    ''' <param name="mpMonitoringPlan">The monitoring plan the test belongs to.</param>
    Public Sub Setup(ByVal tsdTestSummaryData As TestSummaryData, _
                         ByVal mpMonitoringPlan As XmlMonPlan.MonitoringPlan) _
                         Implements IQATestDataView.Setup
        ' Same type check as the QATestSummaryData setter, with its own message code. Like the
        ' setter, this enables fraFFTL only when a test is held.
        If Not tsdTestSummaryData Is Nothing AndAlso tsdTestSummaryData.TestTypeCode <> TestTypeCodeType.FFTLBaseline Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.ERR, _
               "BUIQA-0051", _
               String.Format("Attempting to use a Fuel Flow-to-Load baseline control for a non FFTL baseline, test type '{0}.", _
                                  tsdTestSummaryData.TestTypeCode))
            mtsdTestData = Nothing
        Else
            mtsdTestData = tsdTestSummaryData
        End If
        fraFFTL.Enabled = Not mtsdTestData Is Nothing
        ' Same order as the QATestSummaryData setter: store, display, then clear mblnEdited last,
        ' so loading never counts as an edit.
        mmpMonPlan = mpMonitoringPlan
        DisplayTestData()
        mblnEdited = False
    End Sub

#End Region

    ''' <summary>
    ''' Both code lists are filled once, here, after InitializeComponent has created the combo
    ''' boxes; nothing refills them later.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        MyBase.New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitializeComboBoxes()

    End Sub

    Private Sub InitializeComboBoxes()
        ' The fuel list offers the digits "1" to "9", one for each member Item1 to Item9. Any
        ' other member, such as None, matches no case and is left out, so an empty box is the only
        ' way to express no unit.
        cmbFuelUOM.Items.Clear()
        ' Enum.GetNames orders names by member value, so the digits appear in the order of the
        ' enum's values.
        Dim strFuelUOMCodes() As String = System.Enum.GetNames(GetType(FuelFlowToLoadBaselineUnitsOfMeasureCodeType))
        For Each strFFTLUOMCode As String In strFuelUOMCodes
            ' Each name is parsed back to its member so the Select Case can test members instead
            ' of strings.
            Dim FFTLUOMCode As FuelFlowToLoadBaselineUnitsOfMeasureCodeType = _
                CType([Enum].Parse(GetType(FuelFlowToLoadBaselineUnitsOfMeasureCodeType), strFFTLUOMCode), FuelFlowToLoadBaselineUnitsOfMeasureCodeType)
            Select Case FFTLUOMCode
                Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item1
                    cmbFuelUOM.Items.Add("1")
                Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item2
                    cmbFuelUOM.Items.Add("2")
                Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item3
                    cmbFuelUOM.Items.Add("3")
                Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item4
                    cmbFuelUOM.Items.Add("4")
                Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item5
                    cmbFuelUOM.Items.Add("5")
                Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item6
                    cmbFuelUOM.Items.Add("6")
                Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item7
                    cmbFuelUOM.Items.Add("7")
                Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item8
                    cmbFuelUOM.Items.Add("8")
                Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item9
                    cmbFuelUOM.Items.Add("9")
            End Select
        Next

        ' The heat rate list holds enum names, not digits; DisplayTestData and the Validated
        ' handler use the same names.
        cmbHeatRateUOM.Items.Clear()
        Dim strHeatRateUOMCodes() As String = System.Enum.GetNames(GetType(GHRUnitsOfMeasureCodeType))
        For Each strHeatRateUOMCode As String In strHeatRateUOMCodes
            Dim HRUOMCode As GHRUnitsOfMeasureCodeType = _
                CType([Enum].Parse(GetType(GHRUnitsOfMeasureCodeType), strHeatRateUOMCode), GHRUnitsOfMeasureCodeType)
            ' Skips any name that differs from the one FirstEnumName returns for its value, so a
            ' value with several names is listed at most once.
            If Lantarel.Common.General.FirstEnumName(HRUOMCode) <> strHeatRateUOMCode Then Continue For
            ' Only these two units are offered. cmbHeatRateUOM_Validating still accepts any
            ' defined name typed in by hand.
            If HRUOMCode = Global.Lantarel.Breeze.XmlQACert.GHRUnitsOfMeasureCodeType.BTUKWH OrElse _
               HRUOMCode = Global.Lantarel.Breeze.XmlQACert.GHRUnitsOfMeasureCodeType.BTULB Then
                cmbHeatRateUOM.Items.Add(strHeatRateUOMCode)
            End If
        Next

    End Sub

    Private Sub DisplayTestData()
        ' Copies the held test into every box, or blanks every box when none is held. Only the
        ' first entry of Items is read. Boxes show the record's string properties, while the
        ' Validated handlers write the nullable properties whose names end in an underscore and
        ' then read the string form back.
        If Not mtsdTestData Is Nothing Then
            txtUSP.Text = mtsdTestData.USPID
            txtMID.Text = mtsdTestData.MonitoringSystemID

            txtTestNumber.Text = mtsdTestData.TestNumber
            ' A missing hour shows as an empty box, which the Validated handler reads back as
            ' Nothing, so a blank field left untouched is never a change.
            If mtsdTestData.BeginDateHour_.HasValue Then
                ' ToString uses the current culture, the same culture DateTime.TryParse uses
                ' later, so the Validated handler can parse the shown text back.
                txtTestStart.Text = mtsdTestData.BeginDateHour_.ToString
            Else
                txtTestStart.Text = ""
            End If
            If mtsdTestData.EndDateHour_.HasValue Then
                txtTestEnd.Text = mtsdTestData.EndDateHour_.ToString
            Else
                txtTestEnd.Text = ""
            End If
            txtComment.Text = mtsdTestData.TestComment

            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            ' Guards Items(0) against an empty list; TryCast gives Nothing for an item of any
            ' other type instead of throwing.
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            ' Without a baseline item the summary boxes still show the test while all baseline
            ' boxes are blanked, and every baseline handler ignores edits.
            If Not ffData Is Nothing Then
                txtAccuracyID.Text = ffData.AccuracyTestNumber
                txtPEIID.Text = ffData.PEITestNumber
                txtLoad.Text = ffData.AverageLoad
                txtFuel.Text = ffData.AverageFuelFlowRate
                txtBaselineFTLRatio.Text = ffData.BaselineFuelFlowToLoadRatio
                txtHeatRate.Text = ffData.AverageHourlyHeatInputRate
                txtBaselineGHR.Text = ffData.BaselineGHR
                ' None shows as an empty box and Item1 to Item9 show as "1" to "9", the same text
                ' the list holds.
                Select Case ffData.FuelFlowToLoadUOMCode
                    Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.None
                        cmbFuelUOM.Text = ""
                    Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item1
                        cmbFuelUOM.Text = "1"
                    Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item2
                        cmbFuelUOM.Text = "2"
                    Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item3
                        cmbFuelUOM.Text = "3"
                    Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item4
                        cmbFuelUOM.Text = "4"
                    Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item5
                        cmbFuelUOM.Text = "5"
                    Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item6
                        cmbFuelUOM.Text = "6"
                    Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item7
                        cmbFuelUOM.Text = "7"
                    Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item8
                        cmbFuelUOM.Text = "8"
                    Case FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item9
                        cmbFuelUOM.Text = "9"
                End Select
                ' Shows the name FirstEnumName gives for the stored code, the same form the list
                ' entries use.
                If ffData.GHRUnitsOfMeasureCode <> GHRUnitsOfMeasureCodeType.None Then
                    cmbHeatRateUOM.Text = Lantarel.Common.General.FirstEnumName(ffData.GHRUnitsOfMeasureCode)
                Else
                    cmbHeatRateUOM.Text = ""
                End If
                txtCoFire.Text = ffData.NumberOfHoursExcludedCofiring
                txtRamping.Text = ffData.NumberOfHoursExcludedRamping
                txtLowLoad.Text = ffData.NumberOfHoursExcludedLowRange
            Else
                txtAccuracyID.Text = ""
                txtPEIID.Text = ""
                txtLoad.Text = ""
                txtFuel.Text = ""
                txtBaselineFTLRatio.Text = ""
                txtHeatRate.Text = ""
                txtBaselineGHR.Text = ""
                cmbFuelUOM.Text = ""
                cmbHeatRateUOM.Text = ""
                txtCoFire.Text = ""
                txtRamping.Text = ""
                txtLowLoad.Text = ""
            End If
            ffData = Nothing
        Else
            txtUSP.Text = ""
            txtMID.Text = ""

            txtTestNumber.Text = ""
            txtTestStart.Text = ""
            txtTestEnd.Text = ""
            txtComment.Text = ""

            txtAccuracyID.Text = ""
            txtPEIID.Text = ""
            txtLoad.Text = ""
            txtFuel.Text = ""
            txtBaselineFTLRatio.Text = ""
            txtHeatRate.Text = ""
            txtBaselineGHR.Text = ""
            cmbFuelUOM.Text = ""
            cmbHeatRateUOM.Text = ""
            txtCoFire.Text = ""
            txtRamping.Text = ""
            txtLowLoad.Text = ""
        End If
        ' Runs on every display, with or without a test, so the unit hint beside cmbFuelUOM always
        ' matches the code now shown.
        SetBaselineFFTLUOMErrorProvider()
    End Sub

    ''' <summary>
    ''' Sets the UOM Code error provider with the chosen UOM.
    ''' </summary>
    Private Sub SetBaselineFFTLUOMErrorProvider()
        ' ErrorProvider1 serves as a hint here: the unit text for the chosen code appears as the
        ' tip beside cmbFuelUOM. For example "3" gives (lb/hr)/MWe and "9" gives gph/(mmBtu/hr).
        ' Empty or non-numeric text, or a number outside 1 to 9, clears the tip.
        If IsNumeric(cmbFuelUOM.Text) Then
            ' CDec followed by whole-number compares means "3.0" still gives the hint for 3, while
            ' "3.5" matches no branch and clears it.
            Dim decUOMCode As Decimal = CDec(cmbFuelUOM.Text)
            If decUOMCode = 1 Then
                ErrorProvider1.SetError(cmbFuelUOM, "hscfh/MWe")
            ElseIf decUOMCode = 2 Then
                ErrorProvider1.SetError(cmbFuelUOM, "hscfh/(klb/hr)")
            ElseIf decUOMCode = 3 Then
                ErrorProvider1.SetError(cmbFuelUOM, "(lb/hr)/MWe")
            ElseIf decUOMCode = 4 Then
                ErrorProvider1.SetError(cmbFuelUOM, "(lb/hr)/(klb/hr)")
            ElseIf decUOMCode = 5 Then
                ErrorProvider1.SetError(cmbFuelUOM, "gph/MWe")
            ElseIf decUOMCode = 6 Then
                ErrorProvider1.SetError(cmbFuelUOM, "gph/(klb/hr)")
            ElseIf decUOMCode = 7 Then
                ErrorProvider1.SetError(cmbFuelUOM, "hscfh/(mmBtu/hr)")
            ElseIf decUOMCode = 8 Then
                ErrorProvider1.SetError(cmbFuelUOM, "(lb/hr)/(mmBtu/hr)")
            ElseIf decUOMCode = 9 Then
                ErrorProvider1.SetError(cmbFuelUOM, "gph/(mmBtu/hr)")
            Else
                ErrorProvider1.SetError(cmbFuelUOM, "")
            End If
        Else
            ErrorProvider1.SetError(cmbFuelUOM, "")
        End If
    End Sub

    ''' <summary>
    ''' Picking an entry commits at once instead of waiting for focus to leave.
    ''' cmbFuelUOM_Validating is not run on this path; every list entry is a code from 1 to 9.
    ''' </summary>
    Private Sub cmbFuelUOM_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFuelUOM.SelectedIndexChanged
        cmbFuelUOM_Validated(Me, New EventArgs)
    End Sub

    Private Sub cmbFuelUOM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFuelUOM.Validated
        ' Turns the box text into a member and writes it into the first baseline item.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            If Not ffData Is Nothing Then
                Dim UOMCode As FuelFlowToLoadBaselineUnitsOfMeasureCodeType = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.None
                ' For example "3" parses to 3 and becomes Item3. "2.5" passes IsNumeric, but
                ' Integer.TryParse fails and sets iUOM to 0, so no case matches and the code stays
                ' None; on the focus path cmbFuelUOM_Validating rejects such text first.
                If cmbFuelUOM.Text <> "" AndAlso IsNumeric(cmbFuelUOM.Text) Then
                    Dim iUOM As Integer = -1
                    Integer.TryParse(cmbFuelUOM.Text, iUOM)
                    Select Case iUOM
                        Case 1
                            UOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item1
                        Case 2
                            UOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item2
                        Case 3
                            UOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item3
                        Case 4
                            UOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item4
                        Case 5
                            UOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item5
                        Case 6
                            UOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item6
                        Case 7
                            UOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item7
                        Case 8
                            UOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item8
                        Case 9
                            UOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.Item9
                    End Select
                Else
                    UOMCode = FuelFlowToLoadBaselineUnitsOfMeasureCodeType.None
                End If
                ' Writes only on a real change, so reselecting the stored code raises no
                ' DataEdited. The hint is refreshed only here because DisplayTestData already set
                ' it for the loaded value.
                If ffData.FuelFlowToLoadUOMCode <> UOMCode Then
                    ffData.FuelFlowToLoadUOMCode = UOMCode
                    SetBaselineFFTLUOMErrorProvider()
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs)
                End If
            End If
        End If
    End Sub


    Private Sub cmbFuelUOM_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbFuelUOM.Validating
        ' Runs before Validated when focus leaves, and cancelling keeps focus in the box, so
        ' rejected text never reaches the record. Empty text is allowed and is later stored as
        ' None.
        If cmbFuelUOM.Text <> "" AndAlso Not IsNumeric(cmbFuelUOM.Text) Then
            MsgBox(String.Format("{0} is not a valid Fuel Flow-to-Load baseline UOM code.", cmbFuelUOM.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        Else
            If cmbFuelUOM.Text <> "" Then
                Dim iUOM As Integer = -1
                ' Text such as "4.5" fails Integer.TryParse and leaves iUOM at 0, and "0" or "10"
                ' parse but fall outside 1 to 9; the range test below rejects all of these.
                Integer.TryParse(cmbFuelUOM.Text, iUOM)
                If iUOM < 1 OrElse iUOM > 9 Then
                    MsgBox(String.Format("{0} is not a valid Fuel Flow-to-Load baseline UOM code.", cmbFuelUOM.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Sub cmbHeatRateUOM_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbHeatRateUOM.SelectedIndexChanged
        ' Same immediate commit as the fuel combo, also without the Validating step.
        cmbHeatRateUOM_Validated(Me, New EventArgs)
    End Sub

    Private Sub cmbHeatRateUOM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbHeatRateUOM.Validated
        ' Parses the chosen name back into the enum and writes it to the first baseline item when
        ' it counts as changed.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            If Not ffData Is Nothing Then
                Dim blnChanged As Boolean = False
                Dim GHRUOM As GHRUnitsOfMeasureCodeType = GHRUnitsOfMeasureCodeType.None

                ' Enum.IsDefined with a string matches member names case-sensitively; text it does
                ' not recognise takes the Else branch and is treated as no unit.
                If cmbHeatRateUOM.Text <> "" AndAlso _
                    System.Enum.IsDefined(GetType(GHRUnitsOfMeasureCodeType), cmbHeatRateUOM.Text) Then
                    ' the saved value (or lack there of) is not the current valur so the value
                    GHRUOM = CType([Enum].Parse(GetType(GHRUnitsOfMeasureCodeType), cmbHeatRateUOM.Text), GHRUnitsOfMeasureCodeType)
                    ' A stored None always counts as a change here. Choosing the name None over a
                    ' stored None therefore still writes and raises DataEdited; any other name is
                    ' written only when it differs from the stored code.
                    blnChanged = ffData.GHRUnitsOfMeasureCode = GHRUnitsOfMeasureCodeType.None OrElse _
                        ffData.GHRUnitsOfMeasureCode <> GHRUOM
                Else
                    ' Empty or unknown text clears the code, and counts as a change only when a
                    ' code was stored.
                    GHRUOM = GHRUnitsOfMeasureCodeType.None
                    blnChanged = ffData.GHRUnitsOfMeasureCode <> GHRUOM
                End If

                If blnChanged Then
                    ffData.GHRUnitsOfMeasureCode = GHRUOM
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New EventArgs)
                End If
            End If
        End If
    End Sub


    Private Sub cmbHeatRateUOM_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbHeatRateUOM.Validating
        ' Empty text is allowed. Any other text must be a member name of
        ' GHRUnitsOfMeasureCodeType, checked case-sensitively, so a defined name that the list
        ' does not offer is still accepted.
        If cmbHeatRateUOM.Text <> "" AndAlso Not System.Enum.IsDefined(GetType(GHRUnitsOfMeasureCodeType), cmbHeatRateUOM.Text) Then
            MsgBox(String.Format("{0} is not a valid baseline GHR UOM.", cmbHeatRateUOM.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtTestNumber_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTestNumber.KeyUp
        ' Return commits the test number at once. The four free-text boxes (test number, PEI,
        ' accuracy, comment) have no Validating step, so any text, including empty, is accepted.
        If e.KeyCode = Keys.Return Then
            txtTestNumber_Validated(sender, New EventArgs)
        End If
    End Sub

    Private Sub txtTestNumber_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTestNumber.Validated
        ' VB string comparison treats Nothing and "" as equal, so a blank box over a missing test
        ' number is not a change and raises no event.
        If Not mtsdTestData Is Nothing AndAlso mtsdTestData.TestNumber <> txtTestNumber.Text Then
            mtsdTestData.TestNumber = txtTestNumber.Text
            mblnEdited = True
            RaiseEvent DataEdited(Me, New EventArgs)
        End If
    End Sub

    Private Sub txtPEIID_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPEIID.KeyUp
        If e.KeyCode = Keys.Return Then
            txtPEIID_Validated(sender, New EventArgs)
        End If
    End Sub

    Private Sub txtPEIID_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPEIID.Validated
        ' Writes the PEI test number into the first baseline item; without that item the text is
        ' ignored.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            ' The same Nothing-equals-empty rule applies: clearing a box whose stored number was
            ' already missing changes nothing.
            If Not ffData Is Nothing AndAlso ffData.PEITestNumber <> txtPEIID.Text Then
                ffData.PEITestNumber = txtPEIID.Text
                mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs)
            End If

        End If
    End Sub


    Private Sub txtAccuracyID_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAccuracyID.KeyUp
        If e.KeyCode = Keys.Return Then
            txtAccuracyID_Validated(sender, New EventArgs)
        End If
    End Sub

    Private Sub txtAccuracyID_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccuracyID.Validated
        ' Same first-item lookup and change test as txtPEIID_Validated, applied to the accuracy
        ' test number.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            If Not ffData Is Nothing AndAlso ffData.AccuracyTestNumber <> txtAccuracyID.Text Then
                ffData.AccuracyTestNumber = txtAccuracyID.Text
                mblnEdited = True
                RaiseEvent DataEdited(Me, New EventArgs)
            End If
        End If
    End Sub


    Private Sub txtComment_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtComment.KeyUp
        ' Return commits the comment at once, before focus leaves the box.
        If e.KeyCode = Keys.Return Then
            txtComment_Validated(sender, New EventArgs)
        End If
    End Sub

    Private Sub txtComment_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComment.Validated
        ' The comment lives on the summary itself, so it is saved even when the test has no
        ' baseline item.
        If Not mtsdTestData Is Nothing AndAlso mtsdTestData.TestComment <> txtComment.Text Then
            mtsdTestData.TestComment = txtComment.Text
            mblnEdited = True
            RaiseEvent DataEdited(Me, New EventArgs)
        End If
    End Sub

    Private Sub txtCoFire_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCoFire.KeyUp
        ' Return runs the validation step by hand with a fresh CancelEventArgs and commits only if
        ' it was not cancelled, in the same order the form uses when focus leaves.
        If e.KeyCode = Keys.Return Then
            Dim cea As New System.ComponentModel.CancelEventArgs
            txtCoFire_Validating(sender, cea)
            If Not cea.Cancel Then
                txtCoFire_Validated(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtCoFire_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCoFire.Validated
        ' Parses the box as a decimal into the nullable cofiring hours. Text that does not parse,
        ' including empty text, stores Nothing.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            If Not ffData Is Nothing Then
                Dim decHours As Decimal
                Dim Hours As Nullable(Of Decimal) = Nothing
                Dim blnChanged As Boolean = False
                If Decimal.TryParse(txtCoFire.Text, decHours) Then
                    ' For example stored 12.0 and typed "12" compare equal as decimals, so nothing
                    ' is written and no event is raised; typed "12.5" differs and is stored.
                    blnChanged = Not (ffData.NumberOfHoursExcludedCofiring_.HasValue AndAlso ffData.NumberOfHoursExcludedCofiring_.Value = decHours)
                    Hours = decHours
                Else
                    blnChanged = ffData.NumberOfHoursExcludedCofiring_.HasValue
                    Hours = Nothing
                End If
                If blnChanged Then
                    ffData.NumberOfHoursExcludedCofiring_ = Hours
                    ' Rewrites the box from the record's string form, so the shown text follows
                    ' the record's own formatting of the stored hours.
                    txtCoFire.Text = ffData.NumberOfHoursExcludedCofiring
                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtCoFire_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtCoFire.Validating
        ' The MinValue start is replaced by TryParse on every path that later reads decVal.
        Dim decVal As Decimal = Decimal.MinValue
        ' Empty text passes and later clears the hours. A number must lie from 0 to 2208
        ' inclusive: "2208" passes, while "2208.5", "-1" and non-numeric text are rejected.
        If txtCoFire.Text <> "" Then
            If Not Decimal.TryParse(txtCoFire.Text, decVal) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtCoFire.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            Else
                If decVal < 0 OrElse decVal > 2208 Then
                    MsgBox(String.Format("{0} is not between 0 and 2208.", txtCoFire.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Sub txtRamping_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRamping.KeyUp
        ' Same validate-then-commit sequence as the cofiring box.
        If e.KeyCode = Keys.Return Then
            Dim cea As New System.ComponentModel.CancelEventArgs
            txtRamping_Validating(sender, cea)
            If Not cea.Cancel Then
                txtRamping_Validated(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtRamping_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRamping.Validated
        ' Same parse, compare and write steps as txtCoFire_Validated, applied to the ramping
        ' hours, including rewriting the box from the stored value.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            If Not ffData Is Nothing Then
                Dim decHours As Decimal
                Dim Hours As Nullable(Of Decimal) = Nothing
                Dim blnChanged As Boolean = False
                If Decimal.TryParse(txtRamping.Text, decHours) Then
                    blnChanged = Not (ffData.NumberOfHoursExcludedRamping_.HasValue AndAlso ffData.NumberOfHoursExcludedRamping_.Value = decHours)
                    Hours = decHours
                Else
                    blnChanged = ffData.NumberOfHoursExcludedRamping_.HasValue
                    Hours = Nothing
                End If
                If blnChanged Then
                    ffData.NumberOfHoursExcludedRamping_ = Hours
                    txtRamping.Text = ffData.NumberOfHoursExcludedRamping
                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtRamping_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtRamping.Validating
        ' Same 0 to 2208 inclusive range and empty-text rule as the cofiring hours.
        Dim decVal As Decimal = Decimal.MinValue
        If txtRamping.Text <> "" Then
            If Not Decimal.TryParse(txtRamping.Text, decVal) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtRamping.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            Else
                If decVal < 0 OrElse decVal > 2208 Then
                    MsgBox(String.Format("{0} is not between 0 and 2208.", txtRamping.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Sub txtLowLoad_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLowLoad.KeyUp
        ' Same validate-then-commit sequence on Return as the other hour boxes.
        If e.KeyCode = Keys.Return Then
            Dim cea As New System.ComponentModel.CancelEventArgs
            txtLowLoad_Validating(sender, cea)
            If Not cea.Cancel Then
                txtLowLoad_Validated(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtLowLoad_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLowLoad.Validated
        ' Same steps as the other hour handlers, applied to the hours excluded for low range.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            If Not ffData Is Nothing Then
                Dim decHours As Decimal
                Dim Hours As Nullable(Of Decimal) = Nothing
                Dim blnChanged As Boolean = False
                If Decimal.TryParse(txtLowLoad.Text, decHours) Then
                    blnChanged = Not (ffData.NumberOfHoursExcludedLowRange_.HasValue AndAlso ffData.NumberOfHoursExcludedLowRange_.Value = decHours)
                    Hours = decHours
                Else
                    blnChanged = ffData.NumberOfHoursExcludedLowRange_.HasValue
                    Hours = Nothing
                End If
                If blnChanged Then
                    ffData.NumberOfHoursExcludedLowRange_ = Hours
                    txtLowLoad.Text = ffData.NumberOfHoursExcludedLowRange
                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtLowLoad_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLowLoad.Validating
        ' Same 0 to 2208 inclusive range and empty-text rule as the other two hour boxes.
        Dim decVal As Decimal = Decimal.MinValue
        If txtLowLoad.Text <> "" Then
            If Not Decimal.TryParse(txtLowLoad.Text, decVal) Then
                MsgBox(String.Format("{0} is not a valid numeric entry.", txtLowLoad.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            Else
                If decVal < 0 OrElse decVal > 2208 Then
                    MsgBox(String.Format("{0} is not between 0 and 2208.", txtLowLoad.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Sub txtTestEnd_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTestEnd.KeyUp
        If e.KeyCode = Keys.Return Then
            'Force a trial edit to flag errors (setting the value as invalid).

            Dim cea As New System.ComponentModel.CancelEventArgs
            txtTestEnd_Validating(sender, cea)
            If Not cea.Cancel Then
                'Push the new value to the test data.
                txtTestEnd_Validated(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtTestEnd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTestEnd.Validated
        ' Parses in the current culture; empty or unparseable text stores Nothing. With an end
        ' hour stored, emptying the box clears it and raises DataEdited. Unlike the numeric
        ' handlers, the box text is not rewritten afterwards.
        If Not mtsdTestData Is Nothing Then
            Dim dtHour As DateTime = Nothing
            Dim dtEnd As Nullable(Of DateTime) = Nothing
            Dim blnChanged As Boolean = False
            If DateTime.TryParse(txtTestEnd.Text, dtHour) Then
                ' DateTime equality ignores the text form, so retyping the same moment in another
                ' accepted format is not a change.
                blnChanged = Not (mtsdTestData.EndDateHour_.HasValue AndAlso _
                                  mtsdTestData.EndDateHour_.Value = dtHour)
                dtEnd = dtHour
            Else
                blnChanged = mtsdTestData.EndDateHour_.HasValue
                dtEnd = Nothing
            End If
            If blnChanged Then
                mtsdTestData.EndDateHour_ = dtEnd
                mblnEdited = True
                RaiseEvent DataEdited(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtTestEnd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTestEnd.Validating
        ' Checks only that non-empty text parses as a date and time; it does not compare the end
        ' with the start.
        Dim dtDate As DateTime = Nothing
        If txtTestEnd.Text <> "" AndAlso Not DateTime.TryParse(txtTestEnd.Text, dtDate) Then
            MsgBox(String.Format("{0} is not a valid time entry.", txtTestEnd.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtTestStart_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTestStart.KeyUp
        If e.KeyCode = Keys.Return Then
            'Force a trial edit to flag errors (setting the value as invalid).

            Dim cea As New System.ComponentModel.CancelEventArgs
            txtTestStart_Validating(sender, cea)
            If Not cea.Cancel Then
                'Push the new value to the test data.
                txtTestStart_Validated(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtTestStart_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTestStart.Validated
        ' Mirrors txtTestEnd_Validated for BeginDateHour_, with the same Nothing handling and
        ' change test.
        If Not mtsdTestData Is Nothing Then
            Dim dtHour As DateTime = Nothing
            Dim dtStart As Nullable(Of DateTime) = Nothing
            Dim blnChanged As Boolean = False
            If DateTime.TryParse(txtTestStart.Text, dtHour) Then
                blnChanged = Not (mtsdTestData.BeginDateHour_.HasValue AndAlso _
                                  mtsdTestData.BeginDateHour_.Value = dtHour)
                dtStart = dtHour
            Else
                blnChanged = mtsdTestData.BeginDateHour_.HasValue
                dtStart = Nothing
            End If
            If blnChanged Then
                mtsdTestData.BeginDateHour_ = dtStart
                mblnEdited = True
                RaiseEvent DataEdited(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtTestStart_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTestStart.Validating
        ' Same parse-only check as the end hour box; no ordering against the end is enforced.
        Dim dtHour As DateTime = Nothing
        If txtTestStart.Text <> "" AndAlso Not DateTime.TryParse(txtTestStart.Text, dtHour) Then
            MsgBox(String.Format("{0} is not a valid time entry.", txtTestStart.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtLoad_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLoad.KeyUp
        ' Same validate-then-commit sequence on Return as the hour boxes.
        If e.KeyCode = Keys.Return Then
            Dim cea As New System.ComponentModel.CancelEventArgs
            txtLoad_Validating(sender, cea)
            If Not cea.Cancel Then
                txtLoad_Validated(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtLoad_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLoad.Validated
        ' Parses a decimal into AverageLoad_ and rewrites the box from the string form. With a
        ' comma as group separator, Decimal.TryParse reads "1,000" as 1000, which then shows in
        ' the record's own format.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            If Not ffData Is Nothing Then
                Dim decLoad As Decimal
                Dim Load As Nullable(Of Decimal) = Nothing
                Dim blnChanged As Boolean = False
                If Decimal.TryParse(txtLoad.Text, decLoad) Then
                    blnChanged = Not (ffData.AverageLoad_.HasValue AndAlso ffData.AverageLoad_.Value = decLoad)
                    Load = decLoad
                Else
                    blnChanged = ffData.AverageLoad_.HasValue
                    Load = Nothing
                End If
                If blnChanged Then
                    ffData.AverageLoad_ = Load
                    txtLoad.Text = ffData.AverageLoad
                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtLoad_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLoad.Validating
        ' Unlike the hour boxes, any decimal is accepted here, negatives included; only
        ' non-numeric text is rejected.
        Dim decVal As Decimal
        If txtLoad.Text <> "" AndAlso Not Decimal.TryParse(txtLoad.Text, decVal) Then
            MsgBox(String.Format("{0} is not a valid numeric entry.", txtLoad.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtFuel_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFuel.KeyUp
        ' Same validate-then-commit sequence on Return.
        If e.KeyCode = Keys.Return Then
            Dim cea As New System.ComponentModel.CancelEventArgs
            txtFuel_Validating(sender, cea)
            If Not cea.Cancel Then
                txtFuel_Validated(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtFuel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFuel.Validated
        ' Same steps as txtLoad_Validated, applied to the average fuel flow rate.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            If Not ffData Is Nothing Then
                Dim decFuel As Decimal
                Dim Fuel As Nullable(Of Decimal) = Nothing
                Dim blnChanged As Boolean = False
                If Decimal.TryParse(txtFuel.Text, decFuel) Then
                    blnChanged = Not (ffData.AverageFuelFlowRate_.HasValue AndAlso ffData.AverageFuelFlowRate_.Value = decFuel)
                    Fuel = decFuel
                Else
                    blnChanged = ffData.AverageFuelFlowRate_.HasValue
                    Fuel = Nothing
                End If
                If blnChanged Then
                    ffData.AverageFuelFlowRate_ = Fuel
                    txtFuel.Text = ffData.AverageFuelFlowRate
                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtFuel_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtFuel.Validating
        ' Any decimal passes; only non-numeric, non-empty text is rejected.
        Dim decVal As Decimal
        If txtFuel.Text <> "" AndAlso Not Decimal.TryParse(txtFuel.Text, decVal) Then
            MsgBox(String.Format("{0} is not a valid numeric entry.", txtFuel.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtBaselineFTLRatio_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBaselineFTLRatio.KeyUp
        ' Same validate-then-commit sequence on Return.
        If e.KeyCode = Keys.Return Then
            Dim cea As New System.ComponentModel.CancelEventArgs
            txtBaselineFTLRatio_Validating(sender, cea)
            If Not cea.Cancel Then
                txtBaselineFTLRatio_Validated(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtBaselineFTLRatio_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBaselineFTLRatio.Validated
        ' Same steps as txtLoad_Validated, applied to the baseline fuel flow-to-load ratio. The
        ' ratio is stored as typed; nothing here derives it from the load and fuel boxes.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            If Not ffData Is Nothing Then
                Dim decRatio As Decimal
                Dim Ratio As Nullable(Of Decimal) = Nothing
                Dim blnChanged As Boolean = False
                If Decimal.TryParse(txtBaselineFTLRatio.Text, decRatio) Then
                    blnChanged = Not (ffData.BaselineFuelFlowToLoadRatio_.HasValue AndAlso ffData.BaselineFuelFlowToLoadRatio_.Value = decRatio)
                    Ratio = decRatio
                Else
                    blnChanged = ffData.BaselineFuelFlowToLoadRatio_.HasValue
                    Ratio = Nothing
                End If
                If blnChanged Then
                    ffData.BaselineFuelFlowToLoadRatio_ = Ratio
                    txtBaselineFTLRatio.Text = ffData.BaselineFuelFlowToLoadRatio
                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtBaselineFTLRatio_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBaselineFTLRatio.Validating
        ' Any decimal passes; only non-numeric, non-empty text is rejected.
        Dim decVal As Decimal
        If txtBaselineFTLRatio.Text <> "" AndAlso Not Decimal.TryParse(txtBaselineFTLRatio.Text, decVal) Then
            MsgBox(String.Format("{0} is not a valid numeric entry.", txtBaselineFTLRatio.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtHeatRate_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHeatRate.KeyUp
        ' Same validate-then-commit sequence on Return.
        If e.KeyCode = Keys.Return Then
            Dim cea As New System.ComponentModel.CancelEventArgs
            txtHeatRate_Validating(sender, cea)
            If Not cea.Cancel Then
                txtHeatRate_Validated(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtHeatRate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHeatRate.Validated
        ' Same steps as txtLoad_Validated, applied to the average hourly heat input rate.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            If Not ffData Is Nothing Then
                Dim decHHIR As Decimal
                Dim HHIR As Nullable(Of Decimal) = Nothing
                Dim blnChanged As Boolean = False
                If Decimal.TryParse(txtHeatRate.Text, decHHIR) Then
                    blnChanged = Not (ffData.AverageHourlyHeatInputRate_.HasValue AndAlso ffData.AverageHourlyHeatInputRate_.Value = decHHIR)
                    HHIR = decHHIR
                Else
                    blnChanged = ffData.AverageHourlyHeatInputRate_.HasValue
                    HHIR = Nothing
                End If
                If blnChanged Then
                    ffData.AverageHourlyHeatInputRate_ = HHIR
                    txtHeatRate.Text = ffData.AverageHourlyHeatInputRate
                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtHeatRate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtHeatRate.Validating
        ' Any decimal passes; only non-numeric, non-empty text is rejected.
        Dim decval As Decimal
        If txtHeatRate.Text <> "" AndAlso Not Decimal.TryParse(txtHeatRate.Text, decval) Then
            MsgBox(String.Format("{0} is not a valid numeric entry.", txtHeatRate.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub

    Private Sub txtBaselineGHR_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBaselineGHR.KeyUp
        ' Same validate-then-commit sequence on Return.
        If e.KeyCode = Keys.Return Then
            Dim cea As New System.ComponentModel.CancelEventArgs
            txtBaselineGHR_Validating(sender, cea)
            If Not cea.Cancel Then
                txtBaselineGHR_Validated(sender, New EventArgs)
            End If
        End If
    End Sub

    Private Sub txtBaselineGHR_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBaselineGHR.Validated
        ' Same steps as txtLoad_Validated, applied to the baseline GHR. The value is stored
        ' independently of the unit chosen in cmbHeatRateUOM.
        If Not mtsdTestData Is Nothing Then
            Dim ffData As FuelFlowToLoadBaselineData = Nothing
            If mtsdTestData.Items.Count > 0 Then
                ffData = TryCast(mtsdTestData.Items(0), FuelFlowToLoadBaselineData)
            End If
            If Not ffData Is Nothing Then
                Dim decGHR As Decimal
                Dim GHR As Nullable(Of Decimal) = Nothing
                Dim blnChanged As Boolean = False
                If Decimal.TryParse(txtBaselineGHR.Text, decGHR) Then
                    blnChanged = Not (ffData.BaselineGHR_.HasValue AndAlso ffData.BaselineGHR_.Value = decGHR)
                    GHR = decGHR
                Else
                    blnChanged = ffData.BaselineGHR_.HasValue
                    GHR = Nothing
                End If
                If blnChanged Then
                    ffData.BaselineGHR_ = GHR
                    txtBaselineGHR.Text = ffData.BaselineGHR
                    mblnEdited = True
                    RaiseEvent DataEdited(sender, New EventArgs)
                End If
            End If
        End If
    End Sub

    Private Sub txtBaselineGHR_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBaselineGHR.Validating
        ' Any decimal passes; only non-numeric, non-empty text is rejected, as for the other
        ' measured values.
        Dim decval As Decimal
        If txtBaselineGHR.Text <> "" AndAlso Not Decimal.TryParse(txtBaselineGHR.Text, decval) Then
            MsgBox(String.Format("{0} is not a valid numeric entry.", txtBaselineGHR.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            e.Cancel = True
        End If
    End Sub


End Class
End Namespace
