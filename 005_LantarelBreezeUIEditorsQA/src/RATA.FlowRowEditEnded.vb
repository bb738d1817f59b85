' Handles the end of an edit on a flow-run row in the RATA grid, keeping the grid cells and the
' FlowRATARunData held in the row's Tag in step. Each numeric cell is rounded to a fixed number of
' decimals, written back to both the cell and the data object, and compared with the old value to
' decide whether anything changed. On a change, the code finds the RATASummaryData and RATAData
' that own the parent run and resolves the monitoring load from the latest run end time. It then
' reruns the recalculation chain from traverse data up to the test summary and copies the
' refreshed values back into the flow row, its traverse detail rows and the parent run row.
' Finally it sets the edited flag and raises DataEdited, and any exception is shown in a message
' box and passed to MessageRaising.
Imports Lantarel.Breeze.QACertMain.DataPrep_RATA
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class RATA
    Inherits UserControl
    Implements IQATestDataView

    ''' <summary>
    ''' The sender is expected to be the Xceed DataRow whose edit just ended; the EventArgs carry
    ''' nothing that is used.
    ''' </summary>
    Private Sub FlowRowEditEnded(ByVal sender As Object, ByVal e As EventArgs)
        ' Edits made while the run data panel is hidden or before test data is loaded are ignored
        ' entirely: nothing is rounded, stored or recalculated.
        If pnlRunData.Visible = True AndAlso mtsdTestData IsNot Nothing Then
            ' TryCast leaves drFlow as Nothing for any other sender type, which in turn leaves
            ' frdRunData as Nothing and skips all work.
            Dim drFlow As Xceed.Grid.DataRow = TryCast(sender, Xceed.Grid.DataRow)
            Dim frdRunData As FlowRATARunData = Nothing

            If drFlow IsNot Nothing Then
                frdRunData = TryCast(drFlow.Tag, FlowRATARunData)
            End If

            ' Only rows bound to a FlowRATARunData are processed; rows with another or no Tag fall
            ' through silently.
            If frdRunData IsNot Nothing Then
                Try
                    Dim decValue As Decimal
                    ' blnHaveChanged is only ever ORed with each column's result, so one changed
                    ' column in any block is enough to trigger the recalculation below.
                    Dim blnHaveChanged As Boolean = False

                    ' An empty cell clears the matching property, and this counts as a change only
                    ' if the property held a value before; clearing an already empty value does
                    ' not recalculate.
                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_TRAVCOUNT).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.NumberOfTraversePoints_.HasValue = True)
                        frdRunData.NumberOfTraversePoints_ = Nothing
                    Else
                        ' CType throws InvalidCastException for a value that cannot convert to
                        ' Decimal, which lands in the Catch below with earlier columns already
                        ' stored.
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_TRAVCOUNT).Value, Decimal)
                        ' Decimal.Round without a MidpointRounding argument rounds halves to even,
                        ' so a typed 12.5 becomes 12 and 13.5 becomes 14.
                        decValue = Decimal.Round(decValue, 0)

                        ' The HasValue = False test must come before the comparison: against an
                        ' empty Nullable the lifted <> yields Nothing rather than True, so a first
                        ' entry would otherwise not be seen as a change.
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.NumberOfTraversePoints_.HasValue = False OrElse decValue <> frdRunData.NumberOfTraversePoints_)

                        ' The grid cell gets an Int32 while the data object keeps the Decimal, so
                        ' typing 7.6 shows 8 in the cell and stores 8 on NumberOfTraversePoints_.
                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_TRAVCOUNT).Value = Convert.ToInt32(decValue)
                        frdRunData.NumberOfTraversePoints_ = decValue
                    End If

                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_BAR).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.BarometricPressure_.HasValue = True)
                        frdRunData.BarometricPressure_ = Nothing
                    Else
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_BAR).Value, Decimal)
                        ' Two decimals with half-to-even rounding: 29.925 is stored as 29.92 and
                        ' 29.935 as 29.94.
                        decValue = Decimal.Round(decValue, 2)

                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.BarometricPressure_.HasValue = False OrElse decValue <> frdRunData.BarometricPressure_)

                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_BAR).Value = decValue
                        frdRunData.BarometricPressure_ = decValue
                    End If

                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_STATIC).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.StaticStackPressure_.HasValue = True)
                        frdRunData.StaticStackPressure_ = Nothing
                    Else
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_STATIC).Value, Decimal)
                        ' Static pressure follows the same two-decimal rounding as barometric
                        ' pressure.
                        decValue = Decimal.Round(decValue, 2)

                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.StaticStackPressure_.HasValue = False OrElse decValue <> frdRunData.StaticStackPressure_)

                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_STATIC).Value = decValue
                        frdRunData.StaticStackPressure_ = decValue
                    End If

                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_O2).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.PercentO2_.HasValue = True)
                        frdRunData.PercentO2_ = Nothing
                    Else
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_O2).Value, Decimal)
                        ' Gas percentages for O2, CO2 and moisture are kept to one decimal, e.g.
                        ' 20.95 becomes 21.0 and 20.85 becomes 20.8.
                        decValue = Decimal.Round(decValue, 1)

                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.PercentO2_.HasValue = False OrElse decValue <> frdRunData.PercentO2_)

                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_O2).Value = decValue
                        frdRunData.PercentO2_ = decValue
                    End If

                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_CO2).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.PercentCO2_.HasValue = True)
                        frdRunData.PercentCO2_ = Nothing
                    Else
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_CO2).Value, Decimal)
                        decValue = Decimal.Round(decValue, 1)

                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.PercentCO2_.HasValue = False OrElse decValue <> frdRunData.PercentCO2_)

                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_CO2).Value = decValue
                        frdRunData.PercentCO2_ = decValue
                    End If

                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_H2O).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.PercentMoisture_.HasValue = True)
                        frdRunData.PercentMoisture_ = Nothing
                    Else
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_H2O).Value, Decimal)
                        decValue = Decimal.Round(decValue, 1)

                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.PercentMoisture_.HasValue = False OrElse decValue <> frdRunData.PercentMoisture_)

                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_H2O).Value = decValue
                        frdRunData.PercentMoisture_ = decValue
                    End If

                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_DRYMOL).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.DryMolecularWeight_.HasValue = True)
                        frdRunData.DryMolecularWeight_ = Nothing
                    Else
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_DRYMOL).Value, Decimal)
                        ' The molecular weights stored here can be overwritten after
                        ' recalculation, when the cells are refreshed from the data object further
                        ' down.
                        decValue = Decimal.Round(decValue, 2)

                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.DryMolecularWeight_.HasValue = False OrElse decValue <> frdRunData.DryMolecularWeight_)

                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_DRYMOL).Value = decValue
                        frdRunData.DryMolecularWeight_ = decValue
                    End If

                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_WETMOL).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.WetMolecularWeight_.HasValue = True)
                        frdRunData.WetMolecularWeight_ = Nothing
                    Else
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_WETMOL).Value, Decimal)
                        decValue = Decimal.Round(decValue, 2)

                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.WetMolecularWeight_.HasValue = False OrElse decValue <> frdRunData.WetMolecularWeight_)

                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_WETMOL).Value = decValue
                        frdRunData.WetMolecularWeight_ = decValue
                    End If

                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_VELNOWAF).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.AvgVelocityWithoutWallEffects_.HasValue = True)
                        frdRunData.AvgVelocityWithoutWallEffects_ = Nothing
                    Else
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_VELNOWAF).Value, Decimal)
                        decValue = Decimal.Round(decValue, 2)

                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.AvgVelocityWithoutWallEffects_.HasValue = False OrElse decValue <> frdRunData.AvgVelocityWithoutWallEffects_)

                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_VELNOWAF).Value = decValue
                        frdRunData.AvgVelocityWithoutWallEffects_ = decValue
                    End If

                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_VELWITHWAF).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.AverageVelocityWithWallEffects_.HasValue = True)
                        frdRunData.AverageVelocityWithWallEffects_ = Nothing
                    Else
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_VELWITHWAF).Value, Decimal)
                        decValue = Decimal.Round(decValue, 2)

                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.AverageVelocityWithWallEffects_.HasValue = False OrElse decValue <> frdRunData.AverageVelocityWithWallEffects_)

                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_VELWITHWAF).Value = decValue
                        frdRunData.AverageVelocityWithWallEffects_ = decValue
                    End If

                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_CALWAF).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.CalculatedWAF_.HasValue = True)
                        frdRunData.CalculatedWAF_ = Nothing
                    Else
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_CALWAF).Value, Decimal)
                        ' The wall effects factor keeps five decimals, the finest rounding of any
                        ' column, e.g. 0.987654 becomes 0.98765.
                        decValue = Decimal.Round(decValue, 5)

                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.CalculatedWAF_.HasValue = False OrElse decValue <> frdRunData.CalculatedWAF_)

                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_CALWAF).Value = decValue
                        frdRunData.CalculatedWAF_ = decValue
                    End If

                    If drFlow.Cells.Item(MCONST_FLOWRUNCOL_FLOW).Value Is Nothing = True Then
                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.AverageStackFlowRate_.HasValue = True)
                        frdRunData.AverageStackFlowRate_ = Nothing
                    Else
                        decValue = CType(drFlow.Cells.Item(MCONST_FLOWRUNCOL_FLOW).Value, Decimal)
                        ' Stack flow is rounded to a whole number; it later becomes the parent
                        ' run's reference value.
                        decValue = Decimal.Round(decValue, 0)

                        blnHaveChanged = (blnHaveChanged = True OrElse frdRunData.AverageStackFlowRate_.HasValue = False OrElse decValue <> frdRunData.AverageStackFlowRate_)

                        drFlow.Cells.Item(MCONST_FLOWRUNCOL_FLOW).Value = decValue
                        frdRunData.AverageStackFlowRate_ = decValue
                    End If

                    ' Re-ending an edit without changing any value does no recalculation, does not
                    ' set mblnEdited and raises no event.
                    If blnHaveChanged = True Then
                        Dim drRun As Xceed.Grid.DataRow = Nothing
                        Dim rrdRunData As RATARunData = Nothing
                        Dim ratData As RATAData = Nothing
                        Dim ratSum As RATASummaryData = Nothing
                        Dim mldMonLoad As XmlMonPlan.MonitoringLoadData = Nothing
                        Dim sppPipe As XmlMonPlan.IUnitStackPipe = Nothing

                        ' The parent run row is the owner of the detail grid this flow row sits
                        ' in; rrdRunData is the key used to find the owning summary.
                        If drFlow IsNot Nothing AndAlso drFlow.ParentGrid IsNot Nothing AndAlso drFlow.ParentGrid.ParentDataRow IsNot Nothing Then
                            drRun = drFlow.ParentGrid.ParentDataRow
                            rrdRunData = TryCast(drRun.Tag, RATARunData)
                        End If

                        ' Each RATAData in the test data is searched for the first summary whose
                        ' run list contains the parent run; once one is found both loops stop, so
                        ' later matches are never used.
                        For Each objItem As Object In mtsdTestData.Items
                            Dim ratTemp As RATAData = TryCast(objItem, RATAData)

                            If ratTemp IsNot Nothing Then
                                For Each ratsData As RATASummaryData In ratTemp.RATASummaryData
                                    If ratsData IsNot Nothing AndAlso ratsData.RATARunData IsNot Nothing AndAlso ratsData.RATARunData.Contains(rrdRunData) = True Then
                                        Dim dtmMaxDate As Date? = Nothing
                                        ratSum = ratsData
                                        ratData = ratTemp

                                        For Each rrdRun As RATARunData In ratsData.RATARunData
                                            ' Runs are skipped only once a maximum exists and
                                            ' their end time is missing or not later. Trace: end
                                            ' times Nothing, 10:00, 09:00, 11:00 leave dtmMaxDate
                                            ' at Nothing, then 10:00, unchanged, then 11:00.
                                            If dtmMaxDate Is Nothing = False AndAlso (rrdRun.EndDateTime_ Is Nothing = True OrElse rrdRun.EndDateTime_ <= dtmMaxDate) Then
                                                Continue For
                                            End If

                                            dtmMaxDate = rrdRun.EndDateTime_
                                        Next

                                        ' The stack pipe comes from the monitoring plan by the
                                        ' test's USPID; if it or the latest end time is missing,
                                        ' mldMonLoad stays Nothing and is passed on that way.
                                        sppPipe = mmpMonPlan.FindStackPipe_(mtsdTestData.USPID)

                                        If sppPipe Is Nothing = False AndAlso dtmMaxDate Is Nothing = False Then
                                            mldMonLoad = sppPipe.FindMonitorLoad_(CDate(dtmMaxDate))
                                        End If

                                        ' Exit For leaves only the summary loop; the check after
                                        ' it stops the outer loop once an owner has been found.
                                        Exit For
                                    End If
                                Next
                            End If

                            If ratData IsNot Nothing Then Exit For
                        Next

                        ' If no owning RATAData was found, nothing is recalculated, but the row's
                        ' own stored values have already changed and the edit is still flagged
                        ' below.
                        If ratData IsNot Nothing Then
                            Dim blnOSLoad As Boolean = False

                            ' Preserve Single load on RATATraverseData re-calcs
                            '   when RAC is the claim
                            If mmsdSystem IsNot Nothing AndAlso mmsdSystem.SystemTypeCode = SystemTypeCodeType.FLOW _
                            AndAlso mtsdTestData.TestQualificationData IsNot Nothing Then
                                ' blnOSLoad becomes True if any qualification record carries the
                                ' ORE claim code, and it is only evaluated for FLOW systems that
                                ' have qualification data; otherwise it stays False.
                                For Each qualSource As TestQualificationData In mtsdTestData.TestQualificationData
                                    blnOSLoad = blnOSLoad OrElse (qualSource.TestClaimCode = TestClaimCodeType.ORE)
                                Next
                            End If

                            ' Recalculation runs from the innermost data outward: every traverse
                            ' point of this flow run first, then the flow run, the run's reference
                            ' value, the summary and RATA data, and last the test summary.
                            For Each ratvData As RATATraverseData In frdRunData.RATATraverseData
                                RecalculateRATATraverseData(frdRunData, ratvData)
                            Next

                            RecalculateFlowRATARunData(ratSum, frdRunData)

                            ' The flow run's average stack flow rate becomes the parent RATA run's
                            ' reference value, including clearing it when the flow rate is empty.
                            rrdRunData.RATAReferenceValue_ = frdRunData.AverageStackFlowRate_

                            ' The summary's run list is reordered before the summary itself is
                            ' recalculated.
                            OrderRATARunDataList(ratSum.RATARunData)

                            RecalculateRATASummaryData(mmsdSystem, ratSum)
                            ' Preserves Single Load on RATAStats Data when RAC is selected
                            RecalculateRATAData(mmsdSystem, mldMonLoad, ratData, mmpMonPlan.ReportsOzoneSeasonOnly_, blnOSLoad)
                            ' The method name is used exactly as declared elsewhere in the class.
                            RecalulateTestSummaryForRATA(mtsdTestData)

                            ' Only the first detail grid is read, and each of its rows whose Tag
                            ' is a RATATraverseData gets its calculated velocity cell refreshed,
                            ' or cleared when no velocity was computed.
                            For Each trvData As Xceed.Grid.DataRow In drFlow.DetailGrids(0).DataRows
                                Dim ratdData As RATATraverseData = TryCast(trvData.Tag, RATATraverseData)

                                If ratdData IsNot Nothing AndAlso ratdData.CalculatedVelocity_.HasValue = True Then
                                    trvData.Cells.Item(MCONST_TRAVRUNCOL_CALCVEL).Value = ratdData.CalculatedVelocity_
                                Else
                                    trvData.Cells.Item(MCONST_TRAVRUNCOL_CALCVEL).Value = Nothing
                                End If
                            Next

                            ' Only the four fields that recalculation can change are copied back;
                            ' the other cells already hold the rounded values written above.
                            If frdRunData IsNot Nothing Then
                                If frdRunData.DryMolecularWeight_.HasValue = True Then
                                    drFlow.Cells.Item(MCONST_FLOWRUNCOL_DRYMOL).Value = frdRunData.DryMolecularWeight_
                                Else
                                    drFlow.Cells.Item(MCONST_FLOWRUNCOL_DRYMOL).Value = Nothing
                                End If

                                If frdRunData.WetMolecularWeight_.HasValue = True Then
                                    drFlow.Cells.Item(MCONST_FLOWRUNCOL_WETMOL).Value = frdRunData.WetMolecularWeight_
                                Else
                                    drFlow.Cells.Item(MCONST_FLOWRUNCOL_WETMOL).Value = Nothing
                                End If

                                If frdRunData.AverageStackFlowRate_.HasValue = True Then
                                    drFlow.Cells.Item(MCONST_FLOWRUNCOL_FLOW).Value = frdRunData.AverageStackFlowRate_
                                Else
                                    drFlow.Cells.Item(MCONST_FLOWRUNCOL_FLOW).Value = Nothing
                                End If

                                If frdRunData.AvgVelocityWithoutWallEffects_.HasValue = True Then
                                    drFlow.Cells.Item(MCONST_FLOWRUNCOL_VELNOWAF).Value = frdRunData.AvgVelocityWithoutWallEffects_
                                Else
                                    drFlow.Cells.Item(MCONST_FLOWRUNCOL_VELNOWAF).Value = Nothing
                                End If
                            End If

                            ' The parent run row shows the reference value set from the flow rate,
                            ' so the outer grid matches the data without reloading.
                            If rrdRunData IsNot Nothing Then
                                If rrdRunData.RATAReferenceValue_.HasValue = True Then
                                    drRun.Cells.Item(MCONST_RATARUNCOL_REFVALUE).Value = rrdRunData.RATAReferenceValue_
                                Else
                                    drRun.Cells.Item(MCONST_RATARUNCOL_REFVALUE).Value = Nothing
                                End If
                            End If
                        End If

                        ' Set whenever any value changed, even when no owning RATAData was found
                        ' and no recalculation took place.
                        mblnEdited = True
                        RaiseEvent DataEdited(Me, New EventArgs())
                    End If
                Catch exErr As Exception
                    ' An exception leaves whatever columns were already stored on frdRunData in
                    ' place, and because it skips the lines above, no DataEdited event is raised
                    ' for that edit.
                    MsgBox("Error in validating flow row:  " & exErr.Message, MsgBoxStyle.Critical)
                    ' The same message is also raised with code BUIQA-0188 at error severity so it
                    ' reaches the shared message channel as well as the dialog.
                    MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0188", exErr.Message)
                End Try
            End If
        End If
    End Sub

End Class
End Namespace
