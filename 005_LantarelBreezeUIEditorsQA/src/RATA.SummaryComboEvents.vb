' Handles edits to the RATA summary and test overview combo boxes: operating level, reference
' method, CO2/O2 reference method and test reason. Each Validating handler rejects text that does
' not map to a valid code by setting e.Cancel, which keeps focus in the box and stops its
' Validated handler from running. Each Validated handler finds the RATASummaryData tagged on the
' checked button in tsNodeNavigation (or uses mtsdTestData for test reason), writes the new code
' only when it differs, sets mblnEdited and raises DataEdited. The SelectedIndexChanged handlers
' call the Validated handlers directly, so a dropdown pick takes effect at once. A reference
' method change can also create or delete flow run data children, clear mLoadedRATAList, switch
' dependent inputs between editable and read-only, and for D2H derive a default WAF from the
' monitoring plan.
Imports System.ComponentModel
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.General
Imports Lantarel.Breeze.QACertMain

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView

    'Validate the CO2OrO2ReferenceMethodType change event.
    Private Sub cmbLoadCO2O2Ref_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLoadCO2O2Ref.Validated
        ' Nothing is applied unless the summary panel is showing and test data is loaded.
        If pnlRATASummary.Visible AndAlso mtsdTestData IsNot Nothing Then
            Dim rsdData As RATASummaryData = Nothing
            Try
                ' The loop does not stop at a match, so rsdData ends up coming from the last
                ' checked button in the strip.
                For Each objNode As Object In tsNodeNavigation.Items
                    Dim tsb As ToolStripButton = TryCast(objNode, ToolStripButton)
                    If tsb IsNot Nothing AndAlso tsb.Checked Then
                        ' TryCast gives Nothing when the checked button's tag is not a summary,
                        ' for example a run data node, and the handler then exits below.
                        rsdData = TryCast(tsb.Tag, Lantarel.Breeze.XmlQACert.RATASummaryData)
                    End If
                Next

                If rsdData Is Nothing Then Exit Sub

                ' The friendly text from the box is mapped back to the enum, and NOTSET is treated
                ' here as the result for an empty or unmatched entry.
                Dim mctCO2O2Method As CO2OrO2ReferenceMethodType = QACertMainCommon.DiluentRefMethodEnumFromFriendlyText(cmbLoadCO2O2Ref.Text)

                Dim blnChanged As Boolean = False
                ' With a real method, a change is any difference from the stored code. With
                ' NOTSET, a stored Blank counts as unchanged and any other stored code is replaced
                ' by NOTSET.
                If mctCO2O2Method <> CO2OrO2ReferenceMethodType.NOTSET Then
                    blnChanged = (rsdData.CO2OrO2ReferenceMethodCode <> mctCO2O2Method)
                Else
                    blnChanged = rsdData.CO2OrO2ReferenceMethodCode <> CO2OrO2ReferenceMethodType.Blank
                    mctCO2O2Method = CO2OrO2ReferenceMethodType.NOTSET
                End If
                ' Only a real change marks the control as edited and notifies listeners, so
                ' re-running this handler with the same selection has no side effects.
                If blnChanged Then
                    rsdData.CO2OrO2ReferenceMethodCode = mctCO2O2Method
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs)
                End If
            Catch ex As Exception
                ' Errors are shown to the user and reported through MessageRaising with a
                ' handler-specific code, then swallowed so the form stays usable.
                MsgBox("Error in validing CO2/O2 reference:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0159", ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Applies a dropdown pick at once instead of waiting for focus to leave. The sender and
    ''' arguments passed are not read by the Validated handler.
    ''' </summary>
    Private Sub cmbLoadCO2O2Ref_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLoadCO2O2Ref.SelectedIndexChanged
        cmbLoadCO2O2Ref_Validated(Me, New System.EventArgs)
    End Sub

    Private Sub cmbLoadOpLevel_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbLoadOpLevel.Validating
        Try
            If pnlRATASummary.Visible AndAlso mtsdTestData IsNot Nothing Then
                ' Enum.IsDefined with a string matches member names exactly, so the text must be
                ' one of the OperatingLevelCodeType names. Any other text cancels the move so the
                ' Validated handler never parses it.
                If Not [Enum].IsDefined(GetType(OperatingLevelCodeType), cmbLoadOpLevel.Text) Then
                    MsgBox(String.Format("{0} is not a valid operating level code.", cmbLoadOpLevel.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            MsgBox("Error in validating operating load level:  " & ex.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0160", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies a validated operating level to the selected load and keeps the navigation captions
    ''' in step with the new level.
    ''' </summary>
    Private Sub cmbLoadOpLevel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLoadOpLevel.Validated
        If pnlRATASummary.Visible AndAlso mtsdTestData IsNot Nothing Then
            Dim rsdData As RATASummaryData = Nothing
            Dim tsbSelectedLoad As ToolStripButton = Nothing
            Try
                ' Unlike the other handlers, this loop stops at the first checked button and keeps
                ' it, because its caption may be rewritten below.
                For Each objNode As Object In tsNodeNavigation.Items
                    Dim tsb As ToolStripButton = TryCast(objNode, ToolStripButton)
                    If tsb IsNot Nothing AndAlso tsb.Checked Then
                        rsdData = TryCast(tsb.Tag, Lantarel.Breeze.XmlQACert.RATASummaryData)
                        tsbSelectedLoad = tsb
                        Exit For
                    End If
                Next

                If rsdData Is Nothing Then Exit Sub

                ' Enum.Parse throws on text that is not a member name. When it is reached through
                ' SelectedIndexChanged without prior validation, that exception ends in the Catch
                ' below.
                Dim mctOpLevelType As OperatingLevelCodeType = [Enum].Parse(GetType(OperatingLevelCodeType), cmbLoadOpLevel.Text)
                If rsdData.OperatingLevelCode <> mctOpLevelType Then
                    'Change the text of the node in the treeview to correctly update base on the 
                    'operating level:  RB, or op level, or RB (1) (user defines RB, high, then adds RB duplicate and changes op level to normal)
                    If tsbSelectedLoad.Text = String.Format(MCONST_LOADSUMM_FORMAT, FirstEnumName(rsdData.OperatingLevelCode)) Then
                        'We are changing the text of both the load node and its child node
                        'We only need to change the text if the text is exactly the same as the
                        '   base text.  This is important for situations where we have two RBs.
                        tsbSelectedLoad.Text = String.Format(MCONST_LOADSUMM_FORMAT, FirstEnumName(mctOpLevelType))

                        ' The run data button is found by reference identity with the summary's
                        ' RATARunData, and only the first match is relabelled using the data
                        ' caption format.
                        For Each objChild As Object In tsNodeNavigation.Items
                            Dim tsNode As ToolStripButton = TryCast(objChild, ToolStripButton)
                            If tsNode IsNot Nothing AndAlso tsNode.Tag Is rsdData.RATARunData Then
                                tsNode.Text = String.Format(MCONST_LOADDATA_FORMAT, FirstEnumName(mctOpLevelType))
                                Exit For
                            End If
                        Next
                    End If
                    ' The new code is stored only after the captions are compared, because the
                    ' caption check formats the old OperatingLevelCode. Storing it first would
                    ' make a renamed load's caption never match.
                    rsdData.OperatingLevelCode = mctOpLevelType
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs)
                End If
            Catch ex As Exception
                MsgBox("Error in validating operating load level:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0161", ex.Message)
            End Try
        End If
    End Sub

    Private Sub cmbLoadOpLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLoadOpLevel.SelectedIndexChanged
        cmbLoadOpLevel_Validated(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Rejects a reference method that is unrecognized, unsuitable for the monitoring system type,
    ''' or a WAF method other than D2H. It also asks for confirmation before switching away from a
    ''' method that needs flow run data.
    ''' </summary>
    Private Sub cmbLoadRefMethod_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbLoadRefMethod.Validating
        If pnlRATASummary.Visible AndAlso mtsdTestData IsNot Nothing Then
            ' Only mctCertMethod is used by the system and WAF checks below; the lookup is
            ' repeated for the zero test.
            Dim mctCertMethod As RefMethodCodeType? = QACertMainCommon.RefMethodEnumFromFriendlyText(cmbLoadRefMethod.Text)

            Try
                ' A lookup result of zero is treated as unrecognized text. Cancelling keeps focus
                ' in the box and skips the rest of the checks.
                If QACertMainCommon.RefMethodEnumFromFriendlyText(cmbLoadRefMethod.Text) = 0 Then
                    MsgBox(String.Format("{0} is not a valid reference code.", cmbLoadRefMethod.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    e.Cancel = True
                    Exit Sub
                End If

                Dim rsdData As RATASummaryData = Nothing
                For Each objNode As Object In tsNodeNavigation.Items
                    Dim tsb As ToolStripButton = TryCast(objNode, ToolStripButton)
                    If tsb IsNot Nothing AndAlso tsb.Checked Then
                        rsdData = TryCast(tsb.Tag, Lantarel.Breeze.XmlQACert.RATASummaryData)
                    End If
                Next
                Dim mctOldMethod As RefMethodCodeType = RefMethodCodeType.NOTSET
                ' With no selected summary, validation passes without the system or flow checks.
                If rsdData Is Nothing Then Exit Sub
                mctOldMethod = rsdData.ReferenceMethodCode

                ' dprTempDP stays Nothing, which skips both checks below, when there is no
                ' monitoring system, for HG, HCL and HF (that case assigns nothing), for OP and
                ' for any unlisted type.
                Dim dprTempDP As DataPrep_RATA.SystemTypeCodeEnum? = Nothing
                If mctCertMethod.HasValue AndAlso mmsdSystem IsNot Nothing Then
                    ' Maps the monitoring system type to the DataPrep_RATA category whose
                    ' reference codes are allowed. GAS, SO2AndNOX and MS are all checked against
                    ' the SO2 list.
                    Select Case mmsdSystem.SystemTypeCode
                        Case SystemTypeCodeType.GAS
                            dprTempDP = DataPrep_RATA.SystemTypeCodeEnum.SO2
                        Case SystemTypeCodeType.HG, SystemTypeCodeType.HCL, SystemTypeCodeType.HF
                        Case SystemTypeCodeType.O2, SystemTypeCodeType.CO2

                            dprTempDP = DataPrep_RATA.SystemTypeCodeEnum.CO2_O2
                        Case SystemTypeCodeType.FLOW
                            dprTempDP = DataPrep_RATA.SystemTypeCodeEnum.Flow
                        Case SystemTypeCodeType.NOX
                            'The default refcode doesn't matter here as long as it is valid for the noxr system type
                            dprTempDP = DataPrep_RATA.SystemTypeCodeEnum.NOx
                        Case SystemTypeCodeType.SO2AndNOX
                            dprTempDP = DataPrep_RATA.SystemTypeCodeEnum.SO2
                        Case SystemTypeCodeType.MS
                            'The default refcode doesn't matter here as long as it is valid for the ms system type
                            dprTempDP = DataPrep_RATA.SystemTypeCodeEnum.SO2
                        Case SystemTypeCodeType.OP
                            dprTempDP = Nothing
                    End Select
                End If
                If dprTempDP.HasValue Then
                    ' The error message names the system type from mmsdSystem, which is known to
                    ' be set here because dprTempDP only gets a value when mmsdSystem exists.
                    If Not DataPrep_RATA.IsRefCodeForSystem(mctCertMethod.GetValueOrDefault, dprTempDP.Value) Then
                        MsgBox(String.Format("Reference method {0} is not a valid method for a {1} system.", cmbLoadRefMethod.Text, mmsdSystem.SystemTypeCode.ToString), MsgBoxStyle.OkOnly)
                        e.Cancel = True
                        Exit Sub
                    End If

                    ' WAF reference codes are refused except D2H, which passes and later gets a
                    ' default WAF filled in by the Validated handler.
                    If DataPrep_RATA.IsWAFRefCode(mctCertMethod.GetValueOrDefault) AndAlso mctCertMethod.GetValueOrDefault <> RefMethodCodeType.D2H Then
                        MsgBox("Breeze does not currently support flow RATAs using WAFs.", MsgBoxStyle.Information)

                        e.Cancel = True
                        Exit Sub
                    End If
                End If

                ' The prompt appears only when the method moves from one that needs flow run data
                ' to one that does not, the same transition on which the Validated handler deletes
                ' the flow children.
                If DataPrep_RATA.DoesRefCodeRequireFlowRATARunData(mctOldMethod) AndAlso Not DataPrep_RATA.DoesRefCodeRequireFlowRATARunData(mctCertMethod.GetValueOrDefault) Then
                    If MsgBox("Using this reference method will delete any existing flow data elements not needed to calculate the RATA results." & vbNewLine & _
                         "Continue?", MsgBoxStyle.OkCancel, My.Application.Info.ProductName) = MsgBoxResult.Cancel Then
                        'Some data may have been removed by another event handler, but we'll let that user lose it.
                        cmbLoadRefMethod.Text = QACertMainCommon.UserFriendlyEnumText(mctOldMethod)
                        e.Cancel = True
                    End If
                End If

            Catch ex As Exception
                MsgBox("Error in validating RATA reference:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0162", ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Applies the new reference method: creates or deletes the flow run data children, stores the
    ''' code, then switches the CO2/O2, stack and WAF inputs by method group.
    ''' </summary>
    Private Sub cmbLoadRefMethod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLoadRefMethod.Validated
        '2908 - need to change the result as soon as selection made from dropdown
        If pnlRATASummary.Visible AndAlso mtsdTestData IsNot Nothing Then
            ' An unrecognized text maps to whatever the lookup returns and falls into the Case
            ' Else branch below, which clears every dependent field.
            Dim mctCertMethod As RefMethodCodeType = QACertMainCommon.RefMethodEnumFromFriendlyText(cmbLoadRefMethod.Text)
            Dim rsdData As RATASummaryData = Nothing
            Try
                For Each objNode As Object In tsNodeNavigation.Items
                    Dim tsb As ToolStripButton = TryCast(objNode, ToolStripButton)
                    If tsb IsNot Nothing AndAlso tsb.Checked Then
                        rsdData = TryCast(tsb.Tag, Lantarel.Breeze.XmlQACert.RATASummaryData)
                    End If
                Next
                Dim mctOldMethod As RefMethodCodeType = RefMethodCodeType.NOTSET
                If rsdData Is Nothing Then Exit Sub
                mctOldMethod = rsdData.ReferenceMethodCode

                ' Example: going from a method without flow run data to one that needs it creates
                ' the children, and the reverse transition deletes them. Either structural change
                ' also resets mLoadedRATAList.
                If Not DataPrep_RATA.DoesRefCodeRequireFlowRATARunData(mctOldMethod) AndAlso DataPrep_RATA.DoesRefCodeRequireFlowRATARunData(mctCertMethod) Then
                    'User changed methods TO a method acquiring flow data.  This is okay
                    '   so we will create a flow rata run data.
                    'NOTE:  This is only the need for PREP, but happens now.
                    CreateFlowRATARunDataChildren(rsdData)
                    mLoadedRATAList = Nothing
                ElseIf DataPrep_RATA.DoesRefCodeRequireFlowRATARunData(mctOldMethod) AndAlso Not DataPrep_RATA.DoesRefCodeRequireFlowRATARunData(mctCertMethod) Then
                    'User changed methods AWAY from a method requiring flow data.  This is not okay,
                    '   so we will delete the flow rata run data!
                    'NOTE:  This is only the need for PREP, but happens now.

                    DeleteFlowRataRunDataChildren(rsdData)
                    mLoadedRATAList = Nothing
                End If

                ' Dependent fields are only reset when the code actually differs. Otherwise,
                ' running this handler again, first from SelectedIndexChanged and then on focus
                ' loss, would wipe values typed in between.
                If mctCertMethod <> mctOldMethod Then

                    rsdData.ReferenceMethodCode = mctCertMethod

                    Select Case mctCertMethod
                        ' These methods keep the CO2/O2 reference, stack diameter and stack area
                        ' editable unless the view is read-only, and leave both WAF values
                        ' untouched.
                        Case RefMethodCodeType.Item2FH, RefMethodCodeType.Item2GH, RefMethodCodeType.Item2FJ, RefMethodCodeType.Item2GJ

                            cmbLoadCO2O2Ref.Enabled = Not (mblnReadOnly)
                            txtLoadStackDiam.ReadOnly = mblnReadOnly
                            txtLoadStackArea.ReadOnly = mblnReadOnly
                        ' These methods keep the same inputs editable but clear both the
                        ' calculated and the default WAF, in the boxes and in the data.
                        Case RefMethodCodeType.Item2F, RefMethodCodeType.Item2G
                            cmbLoadCO2O2Ref.Enabled = Not (mblnReadOnly)
                            txtLoadStackDiam.ReadOnly = mblnReadOnly
                            txtLoadStackArea.ReadOnly = mblnReadOnly
                            txtLoadCalcWAF.Text = ""
                            rsdData.CalculatedWAF = ""

                            txtLoadDefaultWAF.Text = ""
                            rsdData.DefaultWAF = ""

                        ' D2H disables and clears the CO2/O2 and stack inputs, clears the
                        ' calculated WAF, and then fills the default WAF from the location
                        ' attributes in force when the test ended.
                        Case RefMethodCodeType.D2H
                            cmbLoadCO2O2Ref.Enabled = False
                            cmbLoadCO2O2Ref.Text = ""
                            rsdData.CO2OrO2ReferenceMethodCode = CO2OrO2ReferenceMethodType.NOTSET

                            txtLoadStackDiam.ReadOnly = True
                            txtLoadStackDiam.Text = ""
                            rsdData.StackDiameter = ""

                            txtLoadStackArea.ReadOnly = True
                            txtLoadStackArea.Text = ""
                            rsdData.StackArea = ""

                            txtLoadCalcWAF.Text = ""
                            rsdData.CalculatedWAF_ = Nothing

                            'Default WAF CALC.
                            'NOTE:  decide actual value using the monitoring plan.
                            Dim strDefaultWAF As String = ""

                            If mtsdTestData IsNot Nothing Then
                                'END DATE IS BEGIN DATE FOR TEST
                                '5930 - Use end date of test instead of begin date
                                Dim dtmTestEndDate As Date? = Nothing
                                ' An end date that IsDate cannot parse leaves dtmTestEndDate
                                ' empty, and the first location attribute record is then used
                                ' without any date matching.
                                If IsDate(mtsdTestData.EndDate) Then
                                    dtmTestEndDate = CDate(mtsdTestData.EndDate)
                                End If

                                ' The unit, stack or pipe is found in the monitoring plan by the
                                ' test's USPID. If none is found, or it has no attribute records,
                                ' mla stays Nothing and no default is set.
                                Dim usp As IUnitStackPipe = mmpMonPlan.FindUnitStackPipe_(mtsdTestData.USPID)
                                Dim mla As MonitoringLocationAttribData = Nothing

                                If usp IsNot Nothing AndAlso usp.MonitoringLocationAttribData IsNot Nothing AndAlso usp.MonitoringLocationAttribData.Count > 0 Then
                                    If Not dtmTestEndDate.HasValue OrElse usp.MonitoringLocationAttribData.Count = 0 Then
                                        mla = usp.MonitoringLocationAttribData(0)
                                    Else
                                        'START AT LAST LINE OF MLA DATA!
                                        Dim dtmTestBegin As Date
                                        Dim dtmThisEnd As Date
                                        ' Records are scanned from last to first, and the first
                                        ' one that began on or before the test end is taken if its
                                        ' end date is blank, unparsable or on or after the test
                                        ' end. Example: record 0 spans days 1 to 10 and record 1
                                        ' begins on day 11 with no end. A test ending on day 15
                                        ' picks record 1, while one ending on day 5 skips record 1
                                        ' and picks record 0.
                                        For intIndex As Integer = usp.MonitoringLocationAttribData.Count - 1 To 0 Step -1
                                            Dim mlaFind As MonitoringLocationAttribData = usp.MonitoringLocationAttribData(intIndex)
                                            If mlaFind IsNot Nothing Then
                                                dtmTestBegin = mlaFind.BeginDate
                                                If dtmTestBegin <= dtmTestEndDate Then
                                                    'Handle blank EndDates
                                                    If Date.TryParse(mlaFind.EndDate, dtmThisEnd) Then
                                                        If dtmTestEndDate <= dtmThisEnd Then
                                                            mla = mlaFind
                                                            Exit For
                                                        End If
                                                    Else
                                                        'OTHERWISE, MATBEGIN DATE FOUND IS <= TEST END DATE
                                                        ' AND EndDate in USP is not valid anyway, use this record!
                                                        mla = mlaFind
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        Next intIndex
                                    End If
                                End If

                                ' With no matching record, or a material of NOTSET, strDefaultWAF
                                ' stays empty.
                                If mla IsNot Nothing AndAlso mla.MaterialCode <> MaterialCodeType.NOTSET Then

                                    ' The value is kept as text with four decimals: BRICK gives
                                    ' "0.9900" and any other material gives "0.9950".
                                    Select Case mla.MaterialCode
                                        Case MaterialCodeType.BRICK
                                            ' Brick and mortar.
                                            strDefaultWAF = "0.9900"
                                        Case Else
                                            strDefaultWAF = "0.9950"
                                    End Select
                                End If
                            End If

                            ' A missing default is reported through MessageRaising, but processing
                            ' continues and the empty text is still written to the box and the
                            ' data.
                            If String.IsNullOrEmpty(strDefaultWAF) Then
                                MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0158", "Unable to default WAF value for method D2H")
                            End If

                            txtLoadDefaultWAF.Text = strDefaultWAF
                            rsdData.DefaultWAF = strDefaultWAF
                        ' 2J is handled like the H and J group: inputs editable unless read-only,
                        ' and WAF values kept.
                        Case RefMethodCodeType.Item2J

                            cmbLoadCO2O2Ref.Enabled = Not (mblnReadOnly)
                            txtLoadStackDiam.ReadOnly = mblnReadOnly
                            txtLoadStackArea.ReadOnly = mblnReadOnly
                        ' Every other method, including an unrecognized one, disables and clears
                        ' the CO2/O2, stack and both WAF fields, so no leftover values remain on
                        ' the summary.
                        Case Else
                            cmbLoadCO2O2Ref.Enabled = False
                            cmbLoadCO2O2Ref.Text = ""
                            rsdData.CO2OrO2ReferenceMethodCode = CO2OrO2ReferenceMethodType.NOTSET

                            txtLoadStackDiam.ReadOnly = True
                            txtLoadStackDiam.Text = ""
                            rsdData.StackDiameter = ""

                            txtLoadStackArea.ReadOnly = True
                            txtLoadStackArea.Text = ""
                            rsdData.StackArea = ""

                            txtLoadCalcWAF.Text = ""
                            rsdData.CalculatedWAF_ = Nothing

                            txtLoadDefaultWAF.Text = ""
                            rsdData.DefaultWAF_ = Nothing

                    End Select

                    ' Reached only when the code changed, so DataEdited fires once per real method
                    ' change.
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs)
                End If
            Catch ex As Exception
                MsgBox("Error in validating RATA reference:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0163", ex.Message)
            End Try
        End If
    End Sub

    '4681 - implement validation and validated events to allow centrally validating and for the info
    ' to drive the change of the load text node to match the refmethod chosen
    Private Sub cmbLoadRefMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLoadRefMethod.SelectedIndexChanged
        ' Calling the Validated handler directly skips Validating, so the flow data deletion
        ' prompt is repeated here before the change is applied.
        If pnlRATASummary.Visible AndAlso mtsdTestData IsNot Nothing Then
            Dim mctCertMethod As RefMethodCodeType? = QACertMainCommon.RefMethodEnumFromFriendlyText(cmbLoadRefMethod.Text)
            Dim rsdData As RATASummaryData = Nothing
            Try
                For Each objNode As Object In tsNodeNavigation.Items
                    Dim tsb As ToolStripButton = TryCast(objNode, ToolStripButton)
                    If tsb IsNot Nothing AndAlso tsb.Checked Then
                        rsdData = TryCast(tsb.Tag, Lantarel.Breeze.XmlQACert.RATASummaryData)
                    End If
                Next
                Dim mctOldMethod As RefMethodCodeType = RefMethodCodeType.NOTSET
                If rsdData Is Nothing Then Exit Sub
                mctOldMethod = rsdData.ReferenceMethodCode

                'prevent the throwing of two messages a la DataLoadedEvent calls in
                '   winforms designer code
                'Validate below!

                If DataPrep_RATA.DoesRefCodeRequireFlowRATARunData(mctOldMethod) AndAlso Not DataPrep_RATA.DoesRefCodeRequireFlowRATARunData(mctCertMethod.GetValueOrDefault) Then
                    If MsgBox("Using this reference method will delete any existing flow data elements not needed to calculate the RATA results." & vbNewLine & _
                         "Continue?", MsgBoxStyle.OkCancel, My.Application.Info.ProductName) = MsgBoxResult.Cancel Then
                        'Some data may have been removed by another event handler, but we'll let that user lose it.
                        cmbLoadRefMethod.Text = QACertMainCommon.UserFriendlyEnumText(mctOldMethod)
                        ' On Cancel the old text is restored and the handler leaves before the
                        ' Validated handler can delete flow data or store the new code.
                        Exit Sub
                    End If
                End If

                ' Applies the method at once, with the same logic used when focus leaves the box.
                cmbLoadRefMethod_Validated(Me, New System.EventArgs)
            Catch ex As Exception
                MsgBox("Error in validating RATA reference:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0164", ex.Message)
            End Try
        End If
    End Sub

    'Validations of test reason
    Private Sub cmbTestReason_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbTestReason.Validating
        ' Empty text is accepted here and turned into NOTSET by the Validated handler. Any other
        ' text must be an exact TestReasonCodeType member name.
        Try
            If cmbTestReason.Text <> "" AndAlso Not [Enum].IsDefined(GetType(TestReasonCodeType), cmbTestReason.Text) Then
                MsgBox(String.Format("{0} is not a valid test reason.", cmbTestReason.Text), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                e.Cancel = True
            End If
        Catch ex As Exception
            MsgBox("Error in validating test reason:  " & ex.Message, MsgBoxStyle.Critical)
            MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0165", ex.Message)
        End Try
    End Sub

    Private Sub cmbTestReason_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTestReason.Validated
        ' Unlike the summary handlers, this is gated by the test overview panel and writes to
        ' mtsdTestData itself rather than to a selected load.
        If pnlTestOverview.Visible AndAlso mtsdTestData IsNot Nothing Then
            Dim blnChanged As Boolean = False
            Dim mctTestReason As TestReasonCodeType = TestReasonCodeType.NOTSET
            Try
                ' Example: an empty box stored as Blank counts as unchanged. An empty box with any
                ' other stored reason replaces it with NOTSET, and a valid name replaces the
                ' stored code only if it differs.
                If cmbTestReason.Text <> "" AndAlso [Enum].IsDefined(GetType(TestReasonCodeType), cmbTestReason.Text) Then
                    mctTestReason = System.Enum.Parse(GetType(TestReasonCodeType), cmbTestReason.Text)
                    blnChanged = (mtsdTestData.TestReasonCode <> mctTestReason)
                Else
                    mctTestReason = TestReasonCodeType.NOTSET
                    blnChanged = mtsdTestData.TestReasonCode <> TestReasonCodeType.Blank
                End If
                If blnChanged Then
                    mtsdTestData.TestReasonCode = mctTestReason
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs)
                End If
            Catch ex As Exception
                MsgBox("Error in validating test reson:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0166", ex.Message)
            End Try
        End If
    End Sub

    Private Sub cmbTestReason_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTestReason.SelectedIndexChanged
        ' Applies a dropdown pick at once. The Validated handler's own IsDefined check keeps
        ' unmatched text from being parsed.
        cmbTestReason_Validated(Me, New System.EventArgs)
    End Sub

End Class
End Namespace
