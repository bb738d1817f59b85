' Shows one linearity check test record in a WinForms control and computes its error figures.
' DisplayTestData copies the shared mtsdTestData record into the controls: header fields, then the
' Low, Mid and High gas levels with up to three injections each, then the cylinder grid.
' RefreshDisplay is the public entry point. It calls DisplayTestData, and when the cylinders tab
' is showing it keeps or moves the grid selection across the rebuild. DisplayErrorLimits writes
' one pair of limits to all three levels. DisplayErrorValues recomputes mean error and linearity
' error from the injection values, and FinalizeHandlers detaches the per-box event handlers.
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Common
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Utils
Imports Lantarel.EDR.Main
Imports Lantarel.xmlStructures
Imports Xceed.Grid

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class LinearityCheck
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView

    ''' <summary>
    ''' Detaches the Validated, Validating and KeyUp handlers from the nine injection time boxes and
    ''' the eighteen reference and measured value boxes, so those boxes stop calling back into this
    ''' control. RemoveHandler on a delegate that is not attached does nothing, so calling this more
    ''' than once does no harm. Any box given these handlers must also be listed here in all three
    ''' groups, or its events keep reaching the control.
    ''' </summary>
    Private Sub FinalizeHandlers()
        RemoveHandler txtLowTime1.Validated, AddressOf TimeTextBoxValidated
        RemoveHandler txtLowTime2.Validated, AddressOf TimeTextBoxValidated
        RemoveHandler txtLowTime3.Validated, AddressOf TimeTextBoxValidated
        RemoveHandler txtMidTime1.Validated, AddressOf TimeTextBoxValidated
        RemoveHandler txtMidTime2.Validated, AddressOf TimeTextBoxValidated
        RemoveHandler txtMidTime3.Validated, AddressOf TimeTextBoxValidated
        RemoveHandler txtHighTime1.Validated, AddressOf TimeTextBoxValidated
        RemoveHandler txtHighTime2.Validated, AddressOf TimeTextBoxValidated
        RemoveHandler txtHighTime3.Validated, AddressOf TimeTextBoxValidated

        RemoveHandler txtLowTime1.Validating, AddressOf TimeTextBoxValidating
        RemoveHandler txtLowTime2.Validating, AddressOf TimeTextBoxValidating
        RemoveHandler txtLowTime3.Validating, AddressOf TimeTextBoxValidating
        RemoveHandler txtMidTime1.Validating, AddressOf TimeTextBoxValidating
        RemoveHandler txtMidTime2.Validating, AddressOf TimeTextBoxValidating
        RemoveHandler txtMidTime3.Validating, AddressOf TimeTextBoxValidating
        RemoveHandler txtHighTime1.Validating, AddressOf TimeTextBoxValidating
        RemoveHandler txtHighTime2.Validating, AddressOf TimeTextBoxValidating
        RemoveHandler txtHighTime3.Validating, AddressOf TimeTextBoxValidating

        RemoveHandler txtLowTime1.KeyUp, AddressOf TimeTextBoxKeyUp
        RemoveHandler txtLowTime2.KeyUp, AddressOf TimeTextBoxKeyUp
        RemoveHandler txtLowTime3.KeyUp, AddressOf TimeTextBoxKeyUp
        RemoveHandler txtMidTime1.KeyUp, AddressOf TimeTextBoxKeyUp
        RemoveHandler txtMidTime2.KeyUp, AddressOf TimeTextBoxKeyUp
        RemoveHandler txtMidTime3.KeyUp, AddressOf TimeTextBoxKeyUp
        RemoveHandler txtHighTime1.KeyUp, AddressOf TimeTextBoxKeyUp
        RemoveHandler txtHighTime2.KeyUp, AddressOf TimeTextBoxKeyUp
        RemoveHandler txtHighTime3.KeyUp, AddressOf TimeTextBoxKeyUp

        ' Reference and measured boxes use the decimal handlers, while the time boxes above use
        ' the time handlers; a box moved between kinds must change groups here too.
        RemoveHandler txtLowReference1.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtLowReference2.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtLowReference3.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtLowMeasured1.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtLowMeasured2.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtLowMeasured3.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtMidReference1.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtMidReference2.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtMidReference3.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtMidMeasured1.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtMidMeasured2.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtMidMeasured3.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtHighReference1.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtHighReference2.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtHighReference3.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtHighMeasured1.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtHighMeasured2.Validated, AddressOf DecimalTextBoxValidated
        RemoveHandler txtHighMeasured3.Validated, AddressOf DecimalTextBoxValidated

        RemoveHandler txtLowReference1.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtLowReference2.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtLowReference3.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtLowMeasured1.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtLowMeasured2.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtLowMeasured3.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtMidReference1.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtMidReference2.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtMidReference3.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtMidMeasured1.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtMidMeasured2.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtMidMeasured3.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtHighReference1.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtHighReference2.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtHighReference3.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtHighMeasured1.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtHighMeasured2.Validating, AddressOf DecimalTextBoxValidating
        RemoveHandler txtHighMeasured3.Validating, AddressOf DecimalTextBoxValidating

        RemoveHandler txtLowReference1.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtLowReference2.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtLowReference3.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtLowMeasured1.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtLowMeasured2.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtLowMeasured3.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtMidReference1.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtMidReference2.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtMidReference3.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtMidMeasured1.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtMidMeasured2.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtMidMeasured3.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtHighReference1.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtHighReference2.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtHighReference3.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtHighMeasured1.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtHighMeasured2.KeyUp, AddressOf DecimalTextBoxKeyUp
        RemoveHandler txtHighMeasured3.KeyUp, AddressOf DecimalTextBoxKeyUp

    End Sub

    ''' <summary>
    ''' Fills every field from mtsdTestData, or blanks them all when it is Nothing, so calling it
    ''' again fully replaces what is shown. Each gas level is read separately through
    ''' GetLinearityGasSummary_, and a missing level only blanks its own fields. The cylinder grid
    ''' is rebuilt from scratch, which drops any row selection; RefreshDisplay is the caller that
    ''' restores it.
    ''' </summary>
    Private Sub DisplayTestData()
        If mtsdTestData IsNot Nothing Then
            txtUSP.Text = mtsdTestData.USPID
            txtComponent.Text = mtsdTestData.ComponentID
            ' The Unknown code is shown as an empty box rather than as an enum name; the same rule
            ' holds for the test reason and test result below.
            If mtsdTestData.SpanScaleCode = SpanScaleCodeType.Unknown Then
                txtSpanCode.Text = ""
            Else
                txtSpanCode.Text = Lantarel.Common.General.FirstEnumName(mtsdTestData.SpanScaleCode)
            End If
            txtTestNumber.Text = mtsdTestData.TestNumber
            If mtsdTestData.TestReasonCode = TestReasonCodeType.Unknown Then
                cboTestReason.Text = ""
            Else
                cboTestReason.Text = Lantarel.Common.General.FirstEnumName(mtsdTestData.TestReasonCode)
            End If
            If mtsdTestData.TestResultCode = TestSummaryTestResultCodeType.Unknown Then
                txtTestResult.Text = ""
            Else
                txtTestResult.Text = Lantarel.Common.General.FirstEnumName(mtsdTestData.TestResultCode)
            End If
            ' Only a Yes indicator checks the box; every other indicator value leaves it
            ' unchecked.
            If mtsdTestData.GracePeriodIndicator = XmlQACert.IndicatorType.Yes Then
                chkGracePeriod.Checked = True
            Else
                chkGracePeriod.Checked = False
            End If
            txtBeginTime.Text = mtsdTestData.BeginDateTime_.ToString
            txtEndTime.Text = mtsdTestData.EndDateTime_.ToString
            txtComment.Text = mtsdTestData.TestComment

            'Get the injection summary data and display for low gas
            Dim sdSumData As LinearitySummaryData = mtsdTestData.GetLinearityGasSummary_(Lantarel.Breeze.XmlQACert.GasLevelCodeType.Low)
            ' A level with no summary clears its nine injection boxes, both mean boxes, the error
            ' box and the APS check box, so no values remain from an earlier record.
            If (sdSumData IsNot Nothing) Then
                txtLowError.Text = sdSumData.PercentError
                If sdSumData.APSIndicator = XmlQACert.IndicatorType.Yes Then
                    chkLowAPS.Checked = True
                Else
                    chkLowAPS.Checked = False
                End If
                txtLowReferenceMean.Text = sdSumData.MeanReferenceValue
                txtLowMeasuredMean.Text = sdSumData.MeanMeasuredValue
                ' Injections are placed by list position: item 0 fills slot 1, item 1 slot 2, item
                ' 2 slot 3. For example, a list of two fills slots 1 and 2 and blanks slot 3, and
                ' items past the third are not shown at all.
                If (sdSumData.LinearityInjectionData.Count > 0) Then
                    Dim sdInjData As LinearityInjectionData = sdSumData.LinearityInjectionData(0)
                    ' A missing injection time gives an empty box, while the reference and
                    ' measured values are copied as they stand.
                    If sdInjData.InjectionDateTime_.HasValue Then
                        txtLowTime1.Text = sdInjData.InjectionDateTime_.ToString
                    Else
                        txtLowTime1.Text = ""
                    End If
                    txtLowReference1.Text = sdInjData.ReferenceValue
                    txtLowMeasured1.Text = sdInjData.MeasuredValue
                Else
                    txtLowTime1.Text = ""
                    txtLowReference1.Text = ""
                    txtLowMeasured1.Text = ""
                End If
                If (sdSumData.LinearityInjectionData.Count > 1) Then
                    Dim sdInjData As LinearityInjectionData = sdSumData.LinearityInjectionData(1)
                    If sdInjData.InjectionDateTime_.HasValue Then
                        txtLowTime2.Text = sdInjData.InjectionDateTime_.ToString
                    Else
                        txtLowTime2.Text = ""
                    End If
                    txtLowReference2.Text = sdInjData.ReferenceValue
                    txtLowMeasured2.Text = sdInjData.MeasuredValue
                Else
                    txtLowTime2.Text = ""
                    txtLowReference2.Text = ""
                    txtLowMeasured2.Text = ""
                End If
                If (sdSumData.LinearityInjectionData.Count > 2) Then
                    Dim sdInjData As LinearityInjectionData = sdSumData.LinearityInjectionData(2)
                    If sdInjData.InjectionDateTime_.HasValue Then
                        txtLowTime3.Text = sdInjData.InjectionDateTime_.ToString
                    Else
                        txtLowTime3.Text = ""
                    End If
                    txtLowReference3.Text = sdInjData.ReferenceValue
                    txtLowMeasured3.Text = sdInjData.MeasuredValue
                Else
                    txtLowTime3.Text = ""
                    txtLowReference3.Text = ""
                    txtLowMeasured3.Text = ""
                End If
            Else
                txtLowTime1.Text = ""
                txtLowTime2.Text = ""
                txtLowTime3.Text = ""
                txtLowReference1.Text = ""
                txtLowReference2.Text = ""
                txtLowReference3.Text = ""
                txtLowMeasured1.Text = ""
                txtLowMeasured2.Text = ""
                txtLowMeasured3.Text = ""
                txtLowReferenceMean.Text = ""
                txtLowMeasuredMean.Text = ""
                txtLowError.Text = ""
                chkLowAPS.Checked = False
            End If


            'Get the injection summary data and display for Medium gas
            sdSumData = mtsdTestData.GetLinearityGasSummary_(Lantarel.Breeze.XmlQACert.GasLevelCodeType.Mid)

            ' The Mid level follows the same slot-by-position and blank-when-missing rules as the
            ' Low level.
            If (sdSumData IsNot Nothing) Then
                txtMidError.Text = sdSumData.PercentError
                If sdSumData.APSIndicator = XmlQACert.IndicatorType.Yes Then
                    chkMidAPS.Checked = True
                Else
                    chkMidAPS.Checked = False
                End If
                txtMidReferenceMean.Text = sdSumData.MeanReferenceValue
                txtMidMeasuredMean.Text = sdSumData.MeanMeasuredValue
                If (sdSumData.LinearityInjectionData.Count > 0) Then
                    Dim sdInjData As LinearityInjectionData = sdSumData.LinearityInjectionData(0)
                    If sdInjData.InjectionDateTime_.HasValue Then
                        txtMidTime1.Text = sdInjData.InjectionDateTime_.ToString
                    Else
                        txtMidTime1.Text = ""
                    End If
                    txtMidReference1.Text = sdInjData.ReferenceValue
                    txtMidMeasured1.Text = sdInjData.MeasuredValue
                Else
                    txtMidTime1.Text = ""
                    txtMidReference1.Text = ""
                    txtMidMeasured1.Text = ""
                End If
                If (sdSumData.LinearityInjectionData.Count > 1) Then
                    Dim sdInjData As LinearityInjectionData = sdSumData.LinearityInjectionData(1)
                    If sdInjData.InjectionDateTime_.HasValue Then
                        txtMidTime2.Text = sdInjData.InjectionDateTime_.ToString
                    Else
                        txtMidTime2.Text = ""
                    End If
                    txtMidReference2.Text = sdInjData.ReferenceValue
                    txtMidMeasured2.Text = sdInjData.MeasuredValue
                Else
                    txtMidTime2.Text = ""
                    txtMidReference2.Text = ""
                    txtMidMeasured2.Text = ""
                End If
                If (sdSumData.LinearityInjectionData.Count > 2) Then
                    Dim sdInjData As LinearityInjectionData = sdSumData.LinearityInjectionData(2)
                    If sdInjData.InjectionDateTime_.HasValue Then
                        txtMidTime3.Text = sdInjData.InjectionDateTime_.ToString
                    Else
                        txtMidTime3.Text = ""
                    End If
                    txtMidReference3.Text = sdInjData.ReferenceValue
                    txtMidMeasured3.Text = sdInjData.MeasuredValue
                Else
                    txtMidTime3.Text = ""
                    txtMidReference3.Text = ""
                    txtMidMeasured3.Text = ""
                End If
            Else
                txtMidTime1.Text = ""
                txtMidTime2.Text = ""
                txtMidTime3.Text = ""
                txtMidReference1.Text = ""
                txtMidReference2.Text = ""
                txtMidReference3.Text = ""
                txtMidMeasured1.Text = ""
                txtMidMeasured2.Text = ""
                txtMidMeasured3.Text = ""
                txtMidReferenceMean.Text = ""
                txtMidMeasuredMean.Text = ""
                txtMidError.Text = ""
                chkMidAPS.Checked = False
            End If


            'Get the injection summary data and display for high gas
            sdSumData = mtsdTestData.GetLinearityGasSummary_(Lantarel.Breeze.XmlQACert.GasLevelCodeType.High)
            ' The High level follows the same rules again; all three blocks must change together
            ' if the injection layout changes.
            If (sdSumData IsNot Nothing) Then
                txtHighError.Text = sdSumData.PercentError
                If sdSumData.APSIndicator = XmlQACert.IndicatorType.Yes Then
                    chkHighAPS.Checked = True
                Else
                    chkHighAPS.Checked = False
                End If
                txtHighReferenceMean.Text = sdSumData.MeanReferenceValue
                txtHighMeasuredMean.Text = sdSumData.MeanMeasuredValue
                If (sdSumData.LinearityInjectionData.Count > 0) Then
                    Dim sdInjData As LinearityInjectionData = sdSumData.LinearityInjectionData(0)
                    If sdInjData.InjectionDateTime_.HasValue Then
                        txtHighTime1.Text = sdInjData.InjectionDateTime_.ToString
                    Else
                        txtHighTime1.Text = ""
                    End If
                    txtHighReference1.Text = sdInjData.ReferenceValue
                    txtHighMeasured1.Text = sdInjData.MeasuredValue
                Else
                    txtHighTime1.Text = ""
                    txtHighReference1.Text = ""
                    txtHighMeasured1.Text = ""
                End If
                If (sdSumData.LinearityInjectionData.Count > 1) Then
                    Dim sdInjData As LinearityInjectionData = sdSumData.LinearityInjectionData(1)
                    If sdInjData.InjectionDateTime_.HasValue Then
                        txtHighTime2.Text = sdInjData.InjectionDateTime_.ToString
                    Else
                        txtHighTime2.Text = ""
                    End If
                    txtHighReference2.Text = sdInjData.ReferenceValue
                    txtHighMeasured2.Text = sdInjData.MeasuredValue
                Else
                    txtHighTime2.Text = ""
                    txtHighReference2.Text = ""
                    txtHighMeasured2.Text = ""
                End If
                If (sdSumData.LinearityInjectionData.Count > 2) Then
                    Dim sdInjData As LinearityInjectionData = sdSumData.LinearityInjectionData(2)
                    If sdInjData.InjectionDateTime_.HasValue Then
                        txtHighTime3.Text = sdInjData.InjectionDateTime_.ToString
                    Else
                        txtHighTime3.Text = ""
                    End If
                    txtHighReference3.Text = sdInjData.ReferenceValue
                    txtHighMeasured3.Text = sdInjData.MeasuredValue
                Else
                    txtHighTime3.Text = ""
                    txtHighReference3.Text = ""
                    txtHighMeasured3.Text = ""
                End If
            Else
                txtHighTime1.Text = ""
                txtHighTime2.Text = ""
                txtHighTime3.Text = ""
                txtHighReference1.Text = ""
                txtHighReference2.Text = ""
                txtHighReference3.Text = ""
                txtHighMeasured1.Text = ""
                txtHighMeasured2.Text = ""
                txtHighMeasured3.Text = ""
                txtHighReferenceMean.Text = ""
                txtHighMeasuredMean.Text = ""
                txtHighError.Text = ""
                chkHighAPS.Checked = False
            End If
            ' The grid is filled only when at least one protocol gas record exists. Otherwise it
            ' is emptied and the placeholder header row is shown instead.
            If mtsdTestData.ProtocolGasData IsNot Nothing AndAlso _
               mtsdTestData.ProtocolGasData.Count > 0 Then
                ' Clear removes every header row, not just mNoCylinderDataRow, and it runs only
                ' while the placeholder is present.
                If xgcCylinders.HeaderRows.Contains(mNoCylinderDataRow) Then
                    xgcCylinders.HeaderRows.Clear()
                End If
                ' Rows are rebuilt rather than updated, so the old DataRow objects and their
                ' selection are gone after this point.
                xgcCylinders.DataRows.Clear()
                For Each prgdCyl As ProtocolGasData In mtsdTestData.ProtocolGasData
                    ' Nothing entries get no row, so the grid can hold fewer rows than
                    ' ProtocolGasData.Count.
                    If prgdCyl IsNot Nothing Then
                        With xgcCylinders.DataRows.AddNew
                            ' The Tag holds the record object itself. RefreshDisplay finds rows
                            ' again by comparing these tags with the records through
                            ' List.Contains.
                            .Tag = prgdCyl
                            .Cells(MCONST_CYLCOL_VENDOR).Value = prgdCyl.VendorIdentifier
                            .Cells(MCONST_CYLCOL_ID).Value = prgdCyl.CylinderIdentifier
                            .Cells(MCONST_CYLCOL_GASCODE).Value = prgdCyl.GasTypeCode.ToString
                            .Cells(MCONST_CYLCOL_GASLVL).Value = prgdCyl.GasLevelCode.ToString
                            Dim dteTemp As Date
                            ' Date.TryParse uses the current culture. An empty or unparsable
                            ' expiration date leaves the cell empty instead of raising an error.
                            If Date.TryParse(prgdCyl.ExpirationDate, dteTemp) Then
                                .Cells(MCONST_CYLCOL_EXP).Value = dteTemp
                            Else
                                .Cells(MCONST_CYLCOL_EXP).Value = Nothing
                            End If
                            ' EndEdit commits the row started by AddNew into the grid.
                            .EndEdit()
                        End With
                    End If
                Next
            Else
                ' The placeholder is added only when it is missing, so repeated calls never stack
                ' it.
                xgcCylinders.DataRows.Clear()
                If xgcCylinders.HeaderRows.Contains(mNoCylinderDataRow) = False Then
                    xgcCylinders.HeaderRows.Add(mNoCylinderDataRow)
                End If
            End If
        Else
            ' With no test record, every text box, check box and the grid are blanked, matching
            ' the per-level empty branches above.
            txtUSP.Text = ""
            txtComponent.Text = ""
            txtSpanCode.Text = ""
            txtTestNumber.Text = ""
            cboTestReason.Text = ""
            txtTestResult.Text = ""
            chkGracePeriod.Checked = False
            txtBeginTime.Text = ""
            txtEndTime.Text = ""
            txtComment.Text = ""
            txtLowTime1.Text = ""
            txtLowTime2.Text = ""
            txtLowTime3.Text = ""
            txtLowReference1.Text = ""
            txtLowReference2.Text = ""
            txtLowReference3.Text = ""
            txtLowMeasured1.Text = ""
            txtLowMeasured2.Text = ""
            txtLowMeasured3.Text = ""
            txtLowReferenceMean.Text = ""
            txtLowMeasuredMean.Text = ""
            txtLowError.Text = ""
            chkLowAPS.Checked = False
            txtMidTime1.Text = ""
            txtMidTime2.Text = ""
            txtMidTime3.Text = ""
            txtMidReference1.Text = ""
            txtMidReference2.Text = ""
            txtMidReference3.Text = ""
            txtMidMeasured1.Text = ""
            txtMidMeasured2.Text = ""
            txtMidMeasured3.Text = ""
            txtMidReferenceMean.Text = ""
            txtMidMeasuredMean.Text = ""
            txtMidError.Text = ""
            chkMidAPS.Checked = False
            txtHighTime1.Text = ""
            txtHighTime2.Text = ""
            txtHighTime3.Text = ""
            txtHighReference1.Text = ""
            txtHighReference2.Text = ""
            txtHighReference3.Text = ""
            txtHighMeasured1.Text = ""
            txtHighMeasured2.Text = ""
            txtHighMeasured3.Text = ""
            txtHighReferenceMean.Text = ""
            txtHighMeasuredMean.Text = ""
            txtHighError.Text = ""
            chkHighAPS.Checked = False

            xgcCylinders.DataRows.Clear()
            If xgcCylinders.HeaderRows.Contains(mNoCylinderDataRow) = False Then
                xgcCylinders.HeaderRows.Add(mNoCylinderDataRow)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redisplays the record and, only when there is protocol gas data and the cylinders tab is
    ''' selected, restores a sensible selection. Before the rebuild it notes the selected row index
    ''' and the records that have no row yet. After the rebuild it selects a row for a new record if
    ''' there is one, and otherwise the same position as before. Any other case just calls
    ''' DisplayTestData without touching the selection.
    ''' </summary>
    Public Sub RefreshDisplay()
        If mtsdTestData IsNot Nothing Then
            If mtsdTestData.ProtocolGasData IsNot Nothing AndAlso _
           mtsdTestData.ProtocolGasData.Count > 0 AndAlso _
           tbcLinearity.SelectedTab Is tabCylinders Then
                ' The wait cursor stays on for the rebuild and selection pass and is reset to the
                ' default at the end of this branch.
                Me.Cursor = Cursors.WaitCursor
                ' Starts from every record in the test; records that already have a row are
                ' removed from this list below, leaving only those that are new to the grid.
                Dim lstItemsToSelect As New List(Of ProtocolGasData)
                For Each cGas As ProtocolGasData In mtsdTestData.ProtocolGasData
                    lstItemsToSelect.Add(cGas)
                Next
                Dim lstExistingItems As New List(Of ProtocolGasData)
                ' -1 means no row was selected; if several rows were selected, the last one in
                ' grid order wins.
                Dim iCurSelected As Integer = -1
                For Each drData As Xceed.Grid.DataRow In xgcCylinders.DataRows

                    Dim objData As ProtocolGasData = TryCast(drData.Tag, ProtocolGasData)
                    If objData IsNot Nothing Then
                        lstExistingItems.Add(objData)
                        If drData.IsSelected Then
                            iCurSelected = xgcCylinders.DataRows.IndexOf(drData)
                        End If
                        If lstItemsToSelect.Contains(objData) Then
                            lstItemsToSelect.Remove(objData)
                        End If
                    End If
                Next

                ' After the rebuild the earlier DataRow objects no longer belong to the grid, so
                ' the selection is found again by record or by index.
                DisplayTestData()
                Dim objNewItem As Xceed.Grid.DataRow = Nothing

                ' Each row whose record is new overwrites objNewItem, so the last new row in grid
                ' order gets selected. For example, with rows A, B and C shown and data now A, B,
                ' C, D, the row for D is chosen.
                If lstItemsToSelect.Count > 0 Then
                    'Need to update something
                    For Each drData As Xceed.Grid.DataRow In xgcCylinders.DataRows
                        Dim prgdCyl As ProtocolGasData = TryCast(drData.Tag, ProtocolGasData)
                        If prgdCyl IsNot Nothing Then
                            'This can be a candidate for creating a new row to select
                            If lstItemsToSelect.Contains(prgdCyl) Then
                                objNewItem = drData
                            End If
                        End If
                    Next
                Else
                    ' With no new records, the same index is reselected, clamped to the end. For
                    ' example, if index 2 was selected and a removal leaves two rows, index 2
                    ' exceeds the last index of 1, so the last row is chosen.
                    If iCurSelected >= 0 Then
                        If iCurSelected > (xgcCylinders.DataRows.Count - 1) Then
                            'Select the last record
                            objNewItem = xgcCylinders.DataRows(xgcCylinders.DataRows.Count - 1)
                        Else
                            objNewItem = xgcCylinders.DataRows(iCurSelected)
                        End If
                    End If
                End If
                If objNewItem IsNot Nothing Then
                    ' Deselects rows one at a time from the front; the loop ends only because
                    ' clearing IsSelected takes a row out of SelectedRows.
                    While (xgcCylinders.SelectedRows.Count > 0)
                        xgcCylinders.SelectedRows(0).IsSelected = False
                    End While
                    ' A row that cannot be selected is still scrolled into view, so the user sees
                    ' where the change landed.
                    If objNewItem.CanBeSelected Then
                        objNewItem.IsSelected = True
                    End If
                    objNewItem.BringIntoView()
                End If
                Me.Cursor = Cursors.Default
            Else
                DisplayTestData()
            End If
        Else
            DisplayTestData()
        End If

    End Sub

    ''' <summary>
    ''' Formats each limit to one decimal place, with Nothing giving an empty box. For example, 5
    ''' shows as "5.0" and 2.46 as "2.5".
    ''' </summary>
    Private Sub DisplayErrorLimits(ByVal decMeanDiffLimit As Nullable(Of Decimal), ByVal decLELimit As Nullable(Of Decimal))
        If decMeanDiffLimit.HasValue Then
            txtLowMeanLimit.Text = Format(decMeanDiffLimit, "0.0")
        Else
            txtLowMeanLimit.Text = ""
        End If
        If decLELimit.HasValue Then
            txtLowLELimit.Text = Format(decLELimit, "0.0")
        Else
            txtLowLELimit.Text = ""
        End If
        ' The Low boxes act as the source for the Mid and High boxes, so they must be set first;
        ' all three levels always show the same limits.
        txtMidMeanLimit.Text = txtLowMeanLimit.Text
        txtMidLELimit.Text = txtLowLELimit.Text
        txtHighMeanLimit.Text = txtLowMeanLimit.Text
        txtHighLELimit.Text = txtLowLELimit.Text
    End Sub

    ''' <summary>
    ''' For each gas level that has a summary, recomputes the reference and measured means from its
    ''' injections with CalculateInjectionSummary. The stored means shown by DisplayTestData are not
    ''' used here. Mean error is the absolute difference of the two means, and the linearity error
    ''' is 100 times that difference divided by the reference mean. For example, a reference mean of
    ''' 50.0 and a measured mean of 48.5 give an error of 1.5 and a linearity error of 3.0.
    ''' </summary>
    Private Sub DisplayErrorValues()
        If Me.mtsdTestData IsNot Nothing Then
            ' Visits each value of GasLevelCodeType in declaration order and asks for that level's
            ' summary.
            For Each sdGasLvl As Lantarel.Breeze.XmlQACert.GasLevelCodeType In [Enum].GetValues(GetType(Lantarel.Breeze.XmlQACert.GasLevelCodeType))
                Dim sdGasSumData As LinearitySummaryData = mtsdTestData.GetLinearityGasSummary_(sdGasLvl)
                If sdGasSumData IsNot Nothing Then
                    Dim linInjInfo As LinearityFunctions.LinearityInjectionSummaryResult = LinearityFunctions.CalculateInjectionSummary(sdGasSumData.LinearityInjectionData)
                    Dim nMeanError As Nullable(Of Decimal) = Nothing
                    Dim nLE As Nullable(Of Decimal) = Nothing
                    ' Both means are needed before anything is shown; if either is missing, both
                    ' the error box and the linearity box are left blank.
                    If linInjInfo.ReferenceMean.HasValue Then
                        If linInjInfo.MeasuredMean.HasValue Then
                            nMeanError = Math.Abs(linInjInfo.ReferenceMean.Value - linInjInfo.MeasuredMean.Value)
                            ' A zero reference mean would divide by zero, so the linearity error
                            ' stays blank while the mean error is still shown. For example, means
                            ' of 0 and 0.4 show an error of 0.4 and a blank linearity box.
                            If linInjInfo.ReferenceMean.Value <> 0 Then
                                nLE = (100 * nMeanError.Value) / linInjInfo.ReferenceMean.Value
                            End If
                        End If
                    End If

                    Dim tbLE As TextBox = Nothing
                    Dim tbError As TextBox = Nothing
                    ' Maps the level to its pair of boxes, so the formatting below is written once
                    ' for all three levels.
                    Select Case sdGasLvl
                        Case Lantarel.Breeze.XmlQACert.GasLevelCodeType.Low
                            tbLE = txtLowLE
                            tbError = txtLowMeanError
                        Case Lantarel.Breeze.XmlQACert.GasLevelCodeType.Mid
                            tbLE = txtMidLE
                            tbError = txtMidMeanError
                        Case Lantarel.Breeze.XmlQACert.GasLevelCodeType.High
                            tbLE = txtHighLE
                            tbError = txtHighMeanError
                    End Select

                    If nMeanError.HasValue Then
                        ' F1 gives one decimal place, matching the "0.0" format used for the
                        ' limits so the values and their limits line up.
                        tbError.Text = String.Format("{0:F1}", nMeanError.Value)
                    Else
                        tbError.Text = ""
                    End If
                    If nLE.HasValue Then
                        tbLE.Text = String.Format("{0:F1}", nLE.Value)
                    Else
                        tbLE.Text = ""
                    End If

                Else
                    ' A level with no summary blanks only its own two boxes and leaves the other
                    ' levels as they are.
                    Select Case sdGasLvl
                        Case Lantarel.Breeze.XmlQACert.GasLevelCodeType.Low
                            txtLowMeanError.Text = ""
                            txtLowLE.Text = ""
                        Case Lantarel.Breeze.XmlQACert.GasLevelCodeType.Mid
                            txtMidMeanError.Text = ""
                            txtMidLE.Text = ""
                        Case Lantarel.Breeze.XmlQACert.GasLevelCodeType.High
                            txtHighMeanError.Text = ""
                            txtHighLE.Text = ""
                    End Select
                End If
            Next
        Else
            ' With no test record loaded, all six error boxes are cleared.
            txtLowMeanError.Text = ""
            txtLowLE.Text = ""
            txtMidMeanError.Text = ""
            txtMidLE.Text = ""
            txtHighMeanError.Text = ""
            txtHighLE.Text = ""
        End If

    End Sub

End Class
End Namespace
